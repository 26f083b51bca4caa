/*
 * Declares the serializable device kinds, each an HVACDevice subclass whose settings live in
 * separate property objects held in public fields. Every field is a DataMember created by its own
 * initializer, so a newly constructed device has all of them. The data contract serializer does
 * not run field initializers when it rebuilds an object, so after reading, the values come from
 * the stored data. Valve, actuator and code property classes recur across HVACValve, HVACActuator
 * and HVACFanCoil, but every field owns its own instance.
 */
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// Valve with its paired actuator; both parts keep their own module id and code.
    /// </summary>
    [DataContract(IsReference = true)]
    public class HVACValve : HVACDevice
    {
        /// <summary>
        /// No Name is given, so the field name is the stored element name; renaming a field means
        /// data saved under the old name no longer fills it.
        /// </summary>
        [DataMember]
        public HVACValvePropType valveType = new HVACValvePropType();

        /// <summary>
        /// Only the standalone valve has the three CustomDeltaP members; the valve part of
        /// HVACFanCoil has none of them.
        /// </summary>
        [DataMember]
        public HVACValvePropCustomDeltaP valveCustomDeltaP = new HVACValvePropCustomDeltaP();
        [DataMember]
        public HVACValvePropCustomDeltaPmin valveCustomDeltaPmin = new HVACValvePropCustomDeltaPmin();
        [DataMember]
        public HVACValvePropCustomDeltaPmax valveCustomDeltaPmax = new HVACValvePropCustomDeltaPmax();
        [DataMember]
        public HVACValvePropWays valveWays = new HVACValvePropWays();
        [DataMember]
        public HVACValvePropFlowRate flowRate = new HVACValvePropFlowRate();
        [DataMember]
        public HVACValvePropNominalDiameter valveDN = new HVACValvePropNominalDiameter();

        /// <summary>
        /// valveCode and actuatorCode share the HVACPropCode type but are distinct instances, so
        /// setting one never changes the other.
        /// </summary>
        [DataMember]
        public HVACValvePropModId valveModId = new HVACValvePropModId();
        [DataMember]
        public HVACPropCode valveCode = new HVACPropCode();


        [DataMember]
        public HVACActuatorPropModId actuatorModId = new HVACActuatorPropModId();
        [DataMember]
        public HVACPropCode actuatorCode = new HVACPropCode();

        [DataMember]
        public HVACActuatorPropType actuatorType = new HVACActuatorPropType();
        /// <summary>
        /// Declaration order does not set the stored order: with no Order given, the serializer
        /// writes base members first and then these in alphabetical order.
        /// </summary>
        [DataMember]
        public HVACActuatorPropVoltage actuatorVoltage = new HVACActuatorPropVoltage();
    }

    /// <summary>
    /// Metering device; every column is created on construction, so none starts out null.
    /// </summary>
    [DataContract(IsReference = true)]
    public class HVACMeasure : HVACDevice
    {
        [DataMember]
        public HVACMeasurePropEnergyOrFlowRate energyOrFlowRate = new HVACMeasurePropEnergyOrFlowRate();
        [DataMember]
        public HVACMeasurePropFluid fluid = new HVACMeasurePropFluid();
        [DataMember]
        public HVACMeasurePropFlow flow = new HVACMeasurePropFlow();
        [DataMember]
        public HVACMeasurePropDimensions dimensions = new HVACMeasurePropDimensions();
        [DataMember]
        public HVACMeasurePropModId measureModId = new HVACMeasurePropModId();

        /// <summary>
        /// measureCode is this device's only HVACPropCode member.
        /// </summary>
        [DataMember]
        public HVACPropCode measureCode = new HVACPropCode();
    }

    /// <summary>
    /// Standalone actuator; it reuses the same property classes as the actuator part of a valve.
    /// </summary>
    [DataContract(IsReference = true)]
    public class HVACActuator : HVACDevice
    {
        /// <summary>
        /// This is the only member the standalone actuator has beyond the actuator part of
        /// HVACValve; the other four use the same types and names.
        /// </summary>
        [DataMember]
        public HVACActuatorPropValveOrShutter actuatorValveOrShutter = new HVACActuatorPropValveOrShutter();
        [DataMember]
        public HVACActuatorPropType actuatorType = new HVACActuatorPropType();
        [DataMember]
        public HVACActuatorPropVoltage actuatorVoltage = new HVACActuatorPropVoltage();
        [DataMember]
        public HVACActuatorPropModId actuatorModId = new HVACActuatorPropModId();
        [DataMember]
        public HVACPropCode actuatorCode = new HVACPropCode();
    }

    /// <summary>
    /// A generic signal carries field power as a double and field voltage as an int.
    /// </summary>
    [DataContract(IsReference = true)]
    public class HVACGenericSignal : HVACDevice
    {
        /// <summary>
        /// A generic signal, like HVACJollyDevice, has no HVACPropCode member.
        /// </summary>
        [DataMember]
        public HVACSignalPropType signalType = new HVACSignalPropType();
        [DataMember]
        public HVACSignalPropModId signalModId = new HVACSignalPropModId();
        [DataMember]
        public HVACSignalPropFieldPow signalFieldPow = new HVACSignalPropFieldPow();
        [DataMember]
        public HVACSignalPropFieldTens signalFieldTens = new HVACSignalPropFieldTens();
    }


    /// <summary>
    /// Fan coil with an embedded actuator and valve and two independent signal slots.
    /// </summary>
    [DataContract(IsReference = true)]
    public class HVACFanCoil : HVACDevice
    {
        /// <summary>
        /// Actuator voltage is kept in a fan-coil-specific class, while the actuator type reuses
        /// HVACActuatorPropType.
        /// </summary>
        [DataMember]
        public HVACFanCoilPropActuatorTens fancoilActuatorTens = new HVACFanCoilPropActuatorTens();
        [DataMember]
        public HVACActuatorPropType fancoilActuatorType = new HVACActuatorPropType();
        [DataMember]
        public HVACFanCoilPropTubes fancoilTubes = new HVACFanCoilPropTubes();
        [DataMember]
        public HVACFanCoilPropCommand fancoilCommand = new HVACFanCoilPropCommand();
        [DataMember]
        public HVACFanCoilPropLocalControl fancoilLocalControl = new HVACFanCoilPropLocalControl();
        [DataMember]
        public HVACFanCoilPropModId fancoilModId = new HVACFanCoilPropModId();

        /// <summary>
        /// A fan coil holds three HVACPropCode members, fancoilCode, actuatorCode and valveCode,
        /// and each is a separate instance.
        /// </summary>
        [DataMember]
        public HVACPropCode fancoilCode = new HVACPropCode();

        [DataMember]
        public HVACFanCoilPropSensors fancoilSensors = new HVACFanCoilPropSensors();

        [DataMember]
        public HVACFanCoilPropRelaisPack fancoilRelaisPack = new HVACFanCoilPropRelaisPack();
        /// <summary>
        /// Both signal slots have the same type, so only the field name tells them apart in stored
        /// data.
        /// </summary>
        [DataMember]
        public HVACFanCoilPropSignal fancoilSignal1 = new HVACFanCoilPropSignal();
        [DataMember]
        public HVACFanCoilPropSignal fancoilSignal2 = new HVACFanCoilPropSignal();

        //fan coil actuator
        [DataMember]
        public HVACActuatorPropModId actuatorModId = new HVACActuatorPropModId();
        [DataMember]
        public HVACPropCode actuatorCode = new HVACPropCode();

        //fan coil valve
        [DataMember]
        public HVACValvePropType valveType = new HVACValvePropType();
        /// <summary>
        /// The fan coil's valve part mirrors HVACValve's valve fields under the same names, minus
        /// the custom delta members.
        /// </summary>
        [DataMember]
        public HVACValvePropWays valveWays = new HVACValvePropWays();
        [DataMember]
        public HVACValvePropFlowRate flowRate = new HVACValvePropFlowRate();
        [DataMember]
        public HVACValvePropNominalDiameter valveDN = new HVACValvePropNominalDiameter();

        [DataMember]
        public HVACValvePropModId valveModId = new HVACValvePropModId();
        [DataMember]
        public HVACPropCode valveCode = new HVACPropCode();

        /// <summary>
        /// There is only one set of valve members, whatever value numValves holds.
        /// </summary>
        [DataMember]
        public HVACFanCoilPropNumValves numValves = new HVACFanCoilPropNumValves();
    }


    /// <summary>
    /// This class carries a DataContract attribute, and its fields are marked DataMember.
    /// </summary>
    [DataContract(IsReference = true)]
    public class HVACJollyDevice : HVACDevice
    {
        [DataMember]
        public HVACJollyPropBusNode busNode = new HVACJollyPropBusNode();
        /// <summary>
        /// All seven IO slots share HVACJollyPropIO; each gets its own instance and is known in
        /// stored data only by its field name.
        /// </summary>
        [DataMember]
        public HVACJollyPropIO ioAIaA = new HVACJollyPropIO();
        [DataMember]
        public HVACJollyPropIO ioAIaB = new HVACJollyPropIO();
        [DataMember]
        public HVACJollyPropIO ioAIp = new HVACJollyPropIO();
        [DataMember]
        public HVACJollyPropIO ioDI = new HVACJollyPropIO();
        [DataMember]
        public HVACJollyPropIO ioAO = new HVACJollyPropIO();
        [DataMember]
        public HVACJollyPropIO ioDO = new HVACJollyPropIO();
        [DataMember]
        public HVACJollyPropIO ioPL = new HVACJollyPropIO();
    }
}
