/*
 * Declares memberless property types over ElPropInt and ElPropStr, with measure and sensor sets
 * marked by comments; every one carries a reference-preserving data contract, and none adds fields
 * or behaviour, so each is told apart from its siblings only by its type.
 */
using System.Runtime.Serialization;

namespace dalviVo
{
    [DataContract(IsReference = true)]
    public class HVACJollyPropIO : ElPropInt {}

    [DataContract(IsReference = true)]
    public class HVACJollyPropBusNode : ElPropInt {}

    [DataContract(IsReference = true)]
    public class HVACControllerModID : ElPropInt {}

    [DataContract(IsReference = true)]
    public class HVACControllerExpModID : ElPropInt{ }


    // measure
    [DataContract(IsReference = true)]
    public class HVACMeasurePropEnergyOrFlowRate : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACMeasurePropFluid : ElPropStr{ }

    [DataContract(IsReference = true)]
    public class HVACMeasurePropFlow : ElPropStr{ }

    [DataContract(IsReference = true)]
    public class HVACMeasurePropDimensions : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACMeasurePropModId : ElPropInt{ }


    // sensor
    [DataContract(IsReference = true)]
    public class HVACSensorPropType1 : ElPropStr {}

    /// <summary>
    /// Type1, Type2 and Type3 are separate classes with the same string base, so each numbered slot
    /// serializes under its own contract name.
    /// </summary>
    [DataContract(IsReference = true)]
    public class HVACSensorPropType2 : ElPropStr {}

    [DataContract(IsReference = true)]
    public class HVACSensorPropType3 : ElPropStr{ }

    [DataContract(IsReference = true)]
    public class HVACSensorPropInstall : ElPropStr{ }

    [DataContract(IsReference = true)]
    public class HVACSensorPropModId : ElPropInt {}
}
