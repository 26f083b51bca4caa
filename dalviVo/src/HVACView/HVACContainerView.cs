/*
 * Serializable placement of an HVAC container in a view: an x, y position plus the project and
 * container it shows.
 */
using System.Runtime.Serialization;

using dalviVo;
using alritixBase;
using VelbeTro;


namespace dalviVo.HVACView
{
    [DataContract(IsReference = true)]
    public class HVACContainerView
    {
        [DataMember]
        private double x;
        [DataMember]
        private double y;
        [DataMember]
        private HVACProject project;
        [DataMember]
        private HVACContainer hvacOjbect;
    }
}
