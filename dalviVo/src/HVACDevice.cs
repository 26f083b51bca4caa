using System.Runtime.Serialization;

namespace dalviVo
{
    // la classe madre dei dispositivi anche se è abstract
    [DataContract(IsReference =true)]
    public abstract class HVACDevice: HVACBase
    {
        //devices hanno solo filtro bus e modID
        [DataMember]
        public HVACDevicePropBusType       busFilter       = new HVACDevicePropBusType();  
    }
}
