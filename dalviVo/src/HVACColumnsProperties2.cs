/*
 * Declares six memberless property types over ElPropStr, ElPropInt and ElPropDbl, each with a
 * reference-preserving data contract, so an instance shared between owners is written once and
 * restored as one object.
 */
using System.Runtime.Serialization;

namespace dalviVo
{
    // valve
    [DataContract(IsReference = true)]
    public class HVACValvePropType : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACValvePropCustomDeltaP : ElPropInt {}

    [DataContract(IsReference = true)]
    public class HVACValvePropCustomDeltaPmin : ElPropDbl {}

    [DataContract(IsReference = true)]
    public class HVACValvePropCustomDeltaPmax : ElPropDbl {}

    [DataContract(IsReference = true)]
    public class HVACValvePropWays : ElPropInt{ }

    [DataContract(IsReference = true)]
    public class HVACValvePropModId : ElPropInt{ }
}
