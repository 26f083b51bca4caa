/*
 * Extends KnxItem with contact and sensor arrays and two parallel slave groups, each an actuator,
 * a code and a contact array; four of the property types that follow add one private serialized id
 * starting at -1.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace dalviVo
{
    [DataContract(IsReference = true)]
    public class KnxDevice : KnxItem
    {
        /// <summary>
        /// The arrays have no initializer, so they stay null until assigned or deserialized.
        /// </summary>
        [DataMember] public KnxColPropContact[] contacts;

        [DataMember] public KnxColPropSensor[] sensors;

        [DataMember] public KnxColPropSlaveActuator slaveActuator1;

        [DataMember] public KnxColPropSlaveCode slaveCode1;

        [DataMember] public KnxColPropContact[] slaveContacts1;

        [DataMember] public KnxColPropSlaveActuator slaveActuator2;

        [DataMember] public KnxColPropSlaveCode slaveCode2;

        [DataMember] public KnxColPropContact[] slaveContacts2;

        /// <summary>
        /// Redeclared as an override with its own backing field, so calls dispatch here instead of
        /// the base auto-property's storage.
        /// </summary>
        public override KnxCommMedia CommMedia { get; set; }
    }


    [DataContract(IsReference = true)]
    public class KnxColPropContact : ElPropObj
    {
        [DataMember]
        private int contactId = -1;
    }


    [DataContract(IsReference = true)]
    public class KnxColPropSensor : ElPropStr
    {
        [DataMember]
        private int sensorId = -1;
    }

    [DataContract(IsReference = true)]
    public class KnxColPropSlaveActuator : ElPropInt
    {
        [DataMember]
        private int slaveId = -1;
    }

    [DataContract(IsReference = true)]
    public class KnxColPropSlaveCode : ElPropStr
    {
        [DataMember]
        private int slaveId = -1;
    }

    public class KnxContactRef
    {
    }

    public class KnxContactList : List<KnxContactRef>
    {
    }
}
