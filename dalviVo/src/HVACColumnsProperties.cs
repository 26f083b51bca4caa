/*
 * Declares memberless subclasses of ElPropStr, ElPropInt and ElPropDbl; each differs from its base
 * only by type, and the four marked IsReference keep shared instances as single references when
 * serialized.
 */
using System.Runtime.Serialization;

namespace dalviVo
{
    // elements properties

    [DataContract(IsReference = true)]
    public class HVACColPropColName : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACColPropColName2 : ElPropStr { }

    [DataContract(IsReference = true)]
    public class HVACSignalPropType : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACSignalPropModId : ElPropInt
    { }

    public class HVACSignalPropFieldPow : ElPropDbl {}

    public class HVACSignalPropFieldTens : ElPropInt{ }

}
