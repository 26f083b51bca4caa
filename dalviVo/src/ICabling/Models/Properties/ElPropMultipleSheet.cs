/*
 * Declares the property types of the cabling sheets for copper media, fiber optics, racks,
 * sub-racks with their upstream links, and workspaces. Each is an empty subclass of a shared base,
 * so every property gets its own type while its behavior comes from that base. ValuesListProp<T>
 * picks from a list of T, ElPropInt, ElPropDbl and ElPropStr hold single values, and EnumValueProp
 * holds an enum. RackSize and PartNumberWithQuantityProvVal are the entry types of two of these
 * lists. Their setters are private, so outside code only reads them, and DataContract
 * serialization fills them on load.
 */
using dalviVo.ICabling.Models.Properties;
using System.Runtime.Serialization;

namespace dalviVo.ICabling.Models.Properties
{
    public class CopperMediaEuroclassProp : ValuesListProp<string> { }
    /// <summary>
    /// Nullable, so the list can hold an entry with no value besides true and false.
    /// </summary>
    public class CopperMediaShieldedProp : ValuesListProp<bool?> { }
    public class CopperMediaCableTypeProp : ValuesListProp<string> { }

    public class EndUserAverageDistanceProp : ElPropDbl
    {
        /// <summary>
        /// A public field that is 100 on every new instance and can be changed per instance. It is
        /// the only member that any property class in this file adds to its base.
        /// </summary>
        public double max = 100;
    }

    public class FiberOpticLayingProp : ValuesListProp<string> { }
    public class FiberOpticDiameterProp : ValuesListProp<string> { }
    public class FiberOpticEuroclassProp : ValuesListProp<string> { }
    public class FiberOpticApplicationProp : ValuesListProp<string> { }
    public class FiberOpticWaveLenProp : ValuesListProp<string> { }
    /// <summary>
    /// Counts are int?, so a list entry can be left without a number.
    /// </summary>
    public class FiberOpticaNumConnectionsProp : ValuesListProp<int?> { }
    public class FiberOpticConnectionTypeProp : ValuesListProp<string> { }
    public class FiberOpticConnectorTypeProp : ValuesListProp<string> { }
    /// <summary>
    /// Entries are database connector records rather than strings, as with the pig tails below.
    /// </summary>
    public class FiberOpticConnectorProp : ValuesListProp<alritixBase.ICablingDB.TeICabFoConnector> { }
    public class FiberOpticDescriptionProp : ElPropStr { }
    public class FiberOpticPartNumberProp : ElPropStr { }
    public class FiberOpticPigTailsProp : ValuesListProp<alritixBase.ICablingDB.TeICabFoPigTail> { }

    public class GenericUserNumCablesProp : ElPropInt { }

    public class RackDefaultMinHeightProp : ElPropInt { }
    public class RackFanProp : EnumValueProp<RackFan> { }
    public class RackReservedUnitsForActiveDevicesProp : ElPropInt { }
    public class RackReservedUnitsProp : ElPropInt { }
    public class RackNumSupportPlanesProp : ElPropInt { }
    public class RackNumPowerUnitsProp : ElPropInt { }
    public class RackNumHorizontalGrommerUnitProp : ElPropInt { }
    public class RackNumVerticalGrommerUnitProp : ElPropInt { }
    public class RackNumAdditionalOpticPanelsProp : ElPropInt { }
    public class RackNumAdditionalPatchPanelsProp : ElPropInt { }

    public class RackHeightUnitsProp : ValuesListProp<int?> {};

    public class RackTypeProp : ValuesListProp<string> { }

    /// <summary>
    /// Width, height and depth of a rack, used as the entries of RackSizeProp. IsReference keeps
    /// one instance shared when several lists point to the same size.
    /// </summary>
    [DataContract(IsReference = true)]
    public class RackSize
    {
        [DataMember]
        public int Height { get; private set; }
        [DataMember]
        public int Width { get; private set; }
        [DataMember]
        public int Depth { get; private set; }
    }
    public class RackSizeProp : ValuesListProp<RackSize> { }

    public class RackModelProp : ValuesListProp<alritixBase.ICablingDB.TeICabCuCabinet> { }
    public class RackCuPatchPanelProp : ValuesListProp<alritixBase.ICablingDB.TeICabCuPanel> { }
    public class RackCuPatchPanelNumProp : ElPropInt { }
    public class RackCuPatchCordProp : ValuesListProp<alritixBase.ICablingDB.TeICabCuPathCord> { }
    public class RackCuPatchCordNumProp : ElPropInt { }
    public class RackFODrawerProp : ValuesListProp<string> { }
    public class RackFODrawerNumProp : ElPropInt { }
    public class RackFOPatchPanelPlateProp : ValuesListProp<alritixBase.ICablingDB.TeICabFoPanelPlate> { }
    public class RackFOPatchPanelPlateNumProp : ElPropInt { }
    /// <summary>
    /// Unlike the other RackFO panel items, this adapter is a single mandatory string, while
    /// SubRackFOUpstreamPatchPanelCableAdapterProp picks from a list of strings.
    /// </summary>
    public class RackFOPatchPanelCableAdapterProp : ElPropStrMandatory { }
    public class RackFOPatchPanelCableAdapterNumProp : ElPropInt { }
    public class RackFOConnectorsNumProp : ElPropInt { }
    public class RackFOPigTailsNumProp : ElPropInt { }
    public class RackFOInterfaceHolderKitProp : ValuesListProp<string> { }
    public class RackFOInterfaceHolderKitNumProp : ElPropInt { }

    public class RootRackPlantNameProp : ElPropStr { }

    public class SubRackParentDistanceProp : ElPropDbl { }
    public class SubRackFOUpstreamDrawerProp : ValuesListProp<string> { }
    public class RackFOUpstreamDrawerNumProp : ElPropInt { }
    public class SubRackFOUpstreamPatchPanelPlateProp : ValuesListProp<alritixBase.ICablingDB.TeICabFoPanelPlate> { }
    public class SubRackFOUpstreamPatchPanelPlateNumProp : ElPropInt { }
    public class SubRackFOUpstreamPatchPanelCableAdapterProp : ValuesListProp<string> { }
    public class SubRackFOUpstreamPatchPanelCableAdapterNumProp : ElPropInt { }
    public class SubRackFOUpstreamConnectorsNumProp : ElPropInt { }
    public class SubRackFOUpstreamPigTailsNumProp : ElPropInt { }
    public class SubRackFOUpstreamInterfaceHolderKitProp : ValuesListProp<string> { }
    public class SubRackFOUpstreamnterfaceHolderKitNumProp : ElPropInt { }
    public class SubRackFOUpstreamNumLinkProp : ElPropInt { }
    public class SubRackFOUpstreamLinkTypeProp : ValuesListProp<alritixBase.ICablingDB.TeICabFoLink> { }

    public class RackCuNumUpstreamCablesProp : ElPropInt { }
    public class RackCuUpstreamPatchPanelProp : ValuesListProp<alritixBase.ICablingDB.TeICabCuPanel> { }
    public class RackUpstreamCuPatchPanelNumProp : ElPropInt { }
    public class RackCuUpstreamPatchCordProp : ValuesListProp<alritixBase.ICablingDB.TeICabCuPathCord> { }
    public class RackCuUpstreamPatchCordNumProp : ElPropInt { }

    public class WorkspaceUserNumStationsProp : ElPropInt { }
    public class WorkspaceUserNumOutletConnectorsPerStationProp : ElPropInt { }
    /// <summary>
    /// Each outlet choice bundles a part number, an integer quantity and a description in one
    /// PartNumberWithQuantityProvVal&lt;int&gt;.
    /// </summary>
    public class WorkSpaceOutletTypeProp : ValuesListProp<PartNumberWithQuantityProvVal<int>> { }
    public class WorkSpaceCuConnectorProp : ValuesListProp<alritixBase.ICablingDB.TeICabCuConnector> { }
    public class WorkSpaceAddCuPatchCordProp : ValuesListProp<bool?> { }
    public class WorkSpaceCuPatchCordProp : ValuesListProp<alritixBase.ICablingDB.TeICabCuPathCord> { }

    /// <summary>
    /// Generic in the quantity type. Having private setters and no constructor here, instances get
    /// their values through DataContract deserialization or through code inside the class.
    /// </summary>
    [DataContract(IsReference = true)]
    public class PartNumberWithQuantityProvVal<T>
    {
        [DataMember]
        public string PartNumber { get; private set; }
        [DataMember]
        public T Quantity { get; private set; }
        [DataMember]
        public string Description { get; private set; }
    }
}
