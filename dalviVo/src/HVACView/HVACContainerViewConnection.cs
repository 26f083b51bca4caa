/*
 * Serializable link between two container views of a project, with nodeA and nodeB as its ends,
 * kept as references.
 */
using System.Runtime.Serialization;

using dalviVo;
using alritixBase;
using VelbeTro;


namespace dalviVo.HVACView
{
    [DataContract(IsReference = true)]
    public class HVACContainerViewConnection
    {
        [DataMember]
        private HVACProject project;

        [DataMember]
        protected HVACContainerView nodeA;
        [DataMember]
        protected HVACContainerView nodeB;

    }
}
