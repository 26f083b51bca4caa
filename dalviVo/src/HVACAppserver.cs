/*
 * Controller type adding nothing beyond HVACController except its serializable identity.
 */
using System.Runtime.Serialization;

namespace dalviVo
{
    [DataContract(IsReference = true)]
    public class HVACAppserver : HVACController
    {
    }
}
