using System.Runtime.Serialization;

namespace dalviVo
{
      //è la classe di tutti i dispositivi, passivi e attivi nel senso che mandano grandezze al controllore
    [DataContract(IsReference = true)]
    public class HVACSensor   : HVACDevice
    {
        //proprietà di base o base proprities
        [DataMember]
        public HVACSensorPropType1        type1              = new HVACSensorPropType1();
      

        //la classe figlia, aspirato, ambiente, immersione
        [DataMember]
        public HVACSensorPropType2            type2              = new HVACSensorPropType2();
        // la classe nipote temperatura
        [DataMember]
        public HVACSensorPropType3        type3              = new HVACSensorPropType3();
        //installazione del sensore
        [DataMember]
        public HVACSensorPropInstall install = new HVACSensorPropInstall();
        //nome sensore
        [DataMember]
        public HVACSensorPropModId sensorModId = new HVACSensorPropModId();          // FC54 è il nome del sensore tra i 500
        //codice del sensore
        [DataMember]
        public HVACPropCode sensorCode = new HVACPropCode();

    }
}
