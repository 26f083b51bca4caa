/*
 * Rack node that describes its upstream link. It holds the distance to its parent, the fiber optic
 * upstream equipment and the copper upstream cables, patch panels and patch cords. The fiber optic
 * equipment covers connectors, pig tails, drawers, patch panel plates, cable adapters, interface
 * holder kits, link type and number of links. Most items have a matching count property.
 */
using System.Runtime.Serialization;
using alritixBase.ICablingDB;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public class CablingSubRack : CablingRack
{
  /// <summary>
  /// The serializer writes and expects this class's members after all inherited ones, each group in
  /// alphabetical order, not in the order written here.
  /// </summary>
  [DataMember]
  public SubRackParentDistanceProp ParentDistanceProp { get; private set; } = new SubRackParentDistanceProp();

  /// <summary>
  /// FOUpstreamConnectors and FOUpstreamPigTails have no initializer, so they start null and are
  /// written as nil elements while unset.
  /// </summary>
  [DataMember]
  public TeICabFoConnector FOUpstreamConnectors { get; private set; }

  [DataMember]
  public TeICabFoPigTail FOUpstreamPigTails { get; private set; }

  [DataMember]
  public SubRackFOUpstreamDrawerProp FOUpstreamDrawerProp { get; private set; } = new SubRackFOUpstreamDrawerProp();

  [DataMember]
  public RackFOUpstreamDrawerNumProp FOUpstreamDrawerNumProp { get; private set; } = new RackFOUpstreamDrawerNumProp();

  [DataMember]
  public SubRackFOUpstreamPatchPanelPlateProp FOUpstreamPatchPanelPlateProp { get; private set; } = new SubRackFOUpstreamPatchPanelPlateProp();

  [DataMember]
  public SubRackFOUpstreamPatchPanelPlateNumProp FOUpstreamPatchPanelPlateNumProp { get; private set; } = new SubRackFOUpstreamPatchPanelPlateNumProp();

  [DataMember]
  public SubRackFOUpstreamPatchPanelCableAdapterProp FOUpstreamPatchPanelCableAdapterProp { get; private set; } = new SubRackFOUpstreamPatchPanelCableAdapterProp();

  /// <summary>
  /// Member names are the XML element names, and some differ from their type names:
  /// FOUpstreamPatchPanelCableAdapterNum, FOUpstreamConnectorsNum, FOUpstreamPigTailsNum and
  /// FOUstreamLinkTypeProp. Renaming any of them changes the element, and earlier text would no
  /// longer fill that member.
  /// </summary>
  [DataMember]
  public SubRackFOUpstreamPatchPanelCableAdapterNumProp FOUpstreamPatchPanelCableAdapterNum { get; private set; } = new SubRackFOUpstreamPatchPanelCableAdapterNumProp();

  [DataMember]
  public SubRackFOUpstreamConnectorsNumProp FOUpstreamConnectorsNum { get; private set; } = new SubRackFOUpstreamConnectorsNumProp();

  [DataMember]
  public SubRackFOUpstreamPigTailsNumProp FOUpstreamPigTailsNum { get; private set; } = new SubRackFOUpstreamPigTailsNumProp();

  [DataMember]
  public SubRackFOUpstreamInterfaceHolderKitProp FOUpstreamInterfaceHolderKitProp { get; private set; } = new SubRackFOUpstreamInterfaceHolderKitProp();

  [DataMember]
  public SubRackFOUpstreamnterfaceHolderKitNumProp FOUpstreamInterfaceHolderKitNumProp { get; private set; } = new SubRackFOUpstreamnterfaceHolderKitNumProp();

  [DataMember]
  public SubRackFOUpstreamLinkTypeProp FOUstreamLinkTypeProp { get; private set; } = new SubRackFOUpstreamLinkTypeProp();

  [DataMember]
  public SubRackFOUpstreamNumLinkProp FOUpstreamNumLinkProp { get; private set; } = new SubRackFOUpstreamNumLinkProp();

  [DataMember]
  public RackCuNumUpstreamCablesProp CuNumUpstreamCablesProp { get; private set; } = new RackCuNumUpstreamCablesProp();

  [DataMember]
  public RackCuUpstreamPatchPanelProp CuUpstreamPatchPanelProp { get; private set; } = new RackCuUpstreamPatchPanelProp();

  [DataMember]
  public RackUpstreamCuPatchPanelNumProp CuUpstreamPatchPanelNumProp { get; private set; } = new RackUpstreamCuPatchPanelNumProp();

  [DataMember]
  public RackCuUpstreamPatchCordProp CuUpstreamPatchCordProp { get; private set; } = new RackCuUpstreamPatchCordProp();

  [DataMember]
  public RackCuUpstreamPatchCordNumProp CuUpstreamPatchCordNumProp { get; private set; } = new RackCuUpstreamPatchCordNumProp();
}
