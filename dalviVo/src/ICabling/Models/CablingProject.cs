/*
 * Project-level container holding the root rack, a modified flag and rack default properties of
 * the same types that each CablingRack carries. It is written by the CablingProject overload of
 * Serialize.
 */
using System.Runtime.Serialization;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public class CablingProject
{
  [DataMember]
  public TElPrjData ParentEleProject { get; private set; }

  /// <summary>
  /// The root rack points back here through its CablingProject member, and IsReference lets that
  /// cycle be written once.
  /// </summary>
  [DataMember]
  private CablingRootRack rootRack;

  /// <summary>
  /// Persisted with the rest, so text stored with Modified set reads back with it set.
  /// </summary>
  [DataMember]
  public bool Modified { get; set; }

  [DataMember]
  public RackDefaultMinHeightProp RackDefaultMinHeightProp { get; private set; } = new RackDefaultMinHeightProp();

  [DataMember]
  public RackFanProp RackFanProp { get; private set; } = new RackFanProp();

  [DataMember]
  public RackReservedUnitsForActiveDevicesProp RackReservedUnitsForActiveDevicesProp { get; private set; } = new RackReservedUnitsForActiveDevicesProp();

  [DataMember]
  public RackReservedUnitsProp RackReservedUnitsProp { get; private set; } = new RackReservedUnitsProp();

  [DataMember]
  public RackNumSupportPlanesProp RackNumSupportPlanesProp { get; private set; } = new RackNumSupportPlanesProp();

  [DataMember]
  public RackNumPowerUnitsProp RackNumPowerUnitsProp { get; private set; } = new RackNumPowerUnitsProp();

  [DataMember]
  public RackNumAdditionalOpticPanelsProp RackNumAdditionalOpticPanelsProp { get; private set; } =
    new RackNumAdditionalOpticPanelsProp();

  [DataMember]
  public RackNumAdditionalPatchPanelsProp RackNumAdditionalPatchPanelsProp { get; private set; } =
    new RackNumAdditionalPatchPanelsProp();
}
