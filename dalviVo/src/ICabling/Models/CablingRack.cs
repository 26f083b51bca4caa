/*
 * Abstract rack node that adds the rack's equipment settings to CablingObject. Most of these come
 * in pairs of an item property and a matching Num property: drawer, patch panel plate, cable
 * adapter, interface holder kit, copper patch panel and patch cord. It also holds height, type,
 * size and model. Its fan, reserved unit, support plane, power unit and additional panel
 * properties use the same types as the project defaults in CablingProject.
 */
using System.Runtime.Serialization;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public abstract class CablingRack : CablingObject
{
  /// <summary>
  /// Each property is created by its initializer on construction. DataContractSerializer builds
  /// objects without running constructors or initializers, so after deserialization a member
  /// missing from the XML stays null.
  /// </summary>
  [DataMember]
  public RackFanProp FanProp { get; private set; } = new RackFanProp();

  [DataMember]
  public RackReservedUnitsForActiveDevicesProp ReservedUnitsForActiveDevicesProp { get; private set; } = new RackReservedUnitsForActiveDevicesProp();

  [DataMember]
  public RackReservedUnitsProp ReservedUnitsProp { get; private set; } = new RackReservedUnitsProp();

  [DataMember]
  public RackNumSupportPlanesProp NumSupportPlanesProp { get; private set; } = new RackNumSupportPlanesProp();

  [DataMember]
  public RackNumPowerUnitsProp NumPowerUnitsProp { get; private set; } = new RackNumPowerUnitsProp();

  /// <summary>
  /// Data member names come from the property names, so renaming a property here changes the XML
  /// element, and text written earlier no longer fills it.
  /// </summary>
  [DataMember]
  public RackNumHorizontalGrommerUnitProp NumHorizontalGrommerUnitProp { get; private set; } = new RackNumHorizontalGrommerUnitProp();

  [DataMember]
  public RackNumVerticalGrommerUnitProp NumVerticalGrommerUnitProp { get; private set; } = new RackNumVerticalGrommerUnitProp();

  [DataMember]
  public RackNumAdditionalOpticPanelsProp NumAdditionalOpticPanelsProp { get; private set; } = new RackNumAdditionalOpticPanelsProp();

  [DataMember]
  public RackNumAdditionalPatchPanelsProp NumAdditionalPatchPanelsProp { get; private set; } = new RackNumAdditionalPatchPanelsProp();

  [DataMember]
  public RackFODrawerProp FODrawerProp { get; private set; } = new RackFODrawerProp();

  [DataMember]
  public RackFODrawerNumProp FODrawerNumProp { get; private set; } = new RackFODrawerNumProp();

  [DataMember]
  public RackFOPatchPanelPlateProp FOPatchPanelPlateProp { get; private set; } = new RackFOPatchPanelPlateProp();

  [DataMember]
  public RackFOPatchPanelPlateNumProp FOPatchPanelPlateNumProp { get; private set; } = new RackFOPatchPanelPlateNumProp();

  [DataMember]
  public RackFOPatchPanelCableAdapterProp FOPatchPanelCableAdapterProp { get; private set; } = new RackFOPatchPanelCableAdapterProp();

  [DataMember]
  public RackFOPatchPanelCableAdapterNumProp FOPatchPanelCableAdapterNumProp { get; private set; } = new RackFOPatchPanelCableAdapterNumProp();

  [DataMember]
  public RackFOConnectorsNumProp FOConnectorsNumProp { get; private set; } = new RackFOConnectorsNumProp();

  [DataMember]
  public RackFOPigTailsNumProp FOPigTailsNumProp { get; private set; } = new RackFOPigTailsNumProp();

  [DataMember]
  public RackFOInterfaceHolderKitProp FOInterfaceHolderKitProp { get; private set; } = new RackFOInterfaceHolderKitProp();

  [DataMember]
  public RackFOInterfaceHolderKitNumProp FOInterfaceHolderKitNumProp { get; private set; } = new RackFOInterfaceHolderKitNumProp();

  [DataMember]
  public RackCuPatchPanelProp CuPatchPanelProp { get; private set; } = new RackCuPatchPanelProp();

  [DataMember]
  public RackCuPatchPanelNumProp CuPatchPanelNumProp { get; private set; } = new RackCuPatchPanelNumProp();

  [DataMember]
  public RackCuPatchCordProp CuPatchCordProp { get; private set; } = new RackCuPatchCordProp();

  [DataMember]
  public RackCuPatchCordNumProp CuPatchCordNumProp { get; private set; } = new RackCuPatchCordNumProp();

  /// <summary>
  /// Plain count with no property wrapper; it starts at zero and has only a private setter, so
  /// outside code can read it but not change it.
  /// </summary>
  [DataMember]
  public int NumUsedRackUnits { get; private set; }

  /// <summary>
  /// Separate from NumUsedRackUnits, which is a raw int rather than a property object.
  /// </summary>
  [DataMember]
  public RackHeightUnitsProp HeightUnitsProp { get; private set; } = new RackHeightUnitsProp();

  [DataMember]
  public RackTypeProp TypeProp { get; private set; } = new RackTypeProp();

  [DataMember]
  public RackSizeProp SizeProp { get; private set; } = new RackSizeProp();

  [DataMember]
  public RackModelProp ModelProp { get; private set; } = new RackModelProp();
}
