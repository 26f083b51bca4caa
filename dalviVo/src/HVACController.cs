using System.Runtime.Serialization;

namespace dalviVo
{
    //la classe che contiene le proprietà del controllore: modello, codice e moduli di espansione
    [DataContract(IsReference = true)]
    public class HVACController : HVACContainer
    {
        //controllore
        [DataMember]
        public HVACControllerModID modID = new HVACControllerModID();// ModId è il nome del controllore tra i 500
        //codice del controllore
        [DataMember]
        public HVACPropCode code = new HVACPropCode();
        /// <summary>
        /// Fixed size of 16 with all slots null at first; empty slots are null, so callers must
        /// check before use.
        /// </summary>
        [DataMember]
        public HVACControllerExpModID[] expansion = new HVACControllerExpModID[16];// il controller può avere da 1 a 16 moduli di espansione installati

    }
}
