/*
 * Declares property types for the actuator, device and fanCoil groups named in the comments,
 * mostly memberless subclasses of ElPropStr, ElPropInt and ElPropDbl with reference-preserving
 * data contracts. Two types add private fields marked DataMember, which the data contract
 * serializer writes and reads despite their private access.
 */
using System.Runtime.Serialization;

namespace dalviVo
{
    // actuator
    [DataContract(IsReference = true)]
    public class HVACActuatorPropValveOrShutter : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACActuatorPropType : ElPropInt {}

    [DataContract(IsReference = true)]
    public class HVACActuatorPropVoltage : ElPropInt {}
    
    [DataContract(IsReference = true)]
    public class HVACActuatorPropModId : ElPropInt {}



    // device
    [DataContract(IsReference = true)]
    public class HVACDevicePropBusType : ElPropInt {}



    //fanCoil
    [DataContract(IsReference = true)]
    public class HVACValvePropFlowRate : ElPropDbl {}

    [DataContract(IsReference = true)]
    public class HVACValvePropNominalDiameter : ElPropDbl {}

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropActuatorTens : ElPropInt {}

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropTubes : ElPropInt{ }

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropCommand : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropLocalControl : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropModId : ElPropInt {}

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropSensors : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropRelaisPack : ElPropInt{ }

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropSignal : ElPropStr
    {
        /// <summary>
        /// A new instance starts at -1 rather than 0; field initializers do not run during data
        /// contract deserialization, so a read-back value comes from the stream, or stays 0 if
        /// absent there.
        /// </summary>
        [DataMember]
        private int signalId = -1;
    }

    [DataContract(IsReference = true)]
    public class HVACFanCoilPropNumValves : ElPropInt{ }

    [DataContract(IsReference = true)]
    public class HVACPropCode : ElPropStr
    {
        /// <summary>
        /// dev starts at its enum's zero value and controllerOrAppServer at false; both are private
        /// but still round-trip through serialization.
        /// </summary>
        [DataMember]
        private HVACDeviceType dev;
        [DataMember]
        private bool controllerOrAppServer;
    }

}
