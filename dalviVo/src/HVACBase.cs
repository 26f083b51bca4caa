using System.Runtime.Serialization;

namespace dalviVo
{
    //classe che "genera" tutti i prop di hvac crontroll, sesnor e device
    [DataContract(IsReference = true)]
    public abstract class HVACBase
    {
        /// <summary>
        /// Serialized as a reference because of IsReference, so a shared parent is not duplicated.
        /// </summary>
        [DataMember]
        protected HVACContainer parent;//container è il controllore
        /// <summary>
        /// Initialized inline; the data contract serializer does not run field initializers, so
        /// after loading these come only from the stream.
        /// </summary>
        [DataMember]
        public HVACColPropColName colName = new HVACColPropColName();
        [DataMember]
        public HVACColPropColName2 colName2 = new HVACColPropColName2();
        [DataMember]
        public HVACColPropColName2 colName3 = new HVACColPropColName2();
    }

}
