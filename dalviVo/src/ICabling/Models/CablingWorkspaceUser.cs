/*
 * End user for work stations. It holds the station count, outlet connectors per station, outlet
 * type, copper connector and patch cord choices, plus the average distance required by
 * CablingEndUser.
 */
using System.Runtime.Serialization;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public class CablingWorkspaceUser : CablingEndUser
{
  /// <summary>
  /// Plain ints with private setters and no initializers, so they stay zero unless set inside the
  /// class or read back from XML.
  /// </summary>
  [DataMember]
  public int NumOutletsPerStation { get; private set; }

  [DataMember]
  public int NumPatchCordPerStation { get; private set; }

  [DataMember]
  public WorkspaceUserNumStationsProp NumStationsProp { get; private set; } = new WorkspaceUserNumStationsProp();

  /// <summary>
  /// Overrides the abstract member with its own instance.
  /// </summary>
  [DataMember]
  public override EndUserAverageDistanceProp AverageDistanceProp { get; protected set; } =
    new EndUserAverageDistanceProp();

  [DataMember]
  public WorkspaceUserNumOutletConnectorsPerStationProp NumOutletConnectorsPerStationProp { get; private set; } = new WorkspaceUserNumOutletConnectorsPerStationProp();

  [DataMember]
  public WorkSpaceOutletTypeProp OutletTypeProp { get; private set; } = new WorkSpaceOutletTypeProp();

  [DataMember]
  public WorkSpaceCuConnectorProp CuConnectorProp { get; private set; } = new WorkSpaceCuConnectorProp();

  [DataMember]
  public WorkSpaceAddCuPatchCordProp AddCuPatchCordProp { get; private set; } = new WorkSpaceAddCuPatchCordProp();

  [DataMember]
  public WorkSpaceCuPatchCordProp CuPatchCordProp { get; private set; } = new WorkSpaceCuPatchCordProp();
}
