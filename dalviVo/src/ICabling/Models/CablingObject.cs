/*
 * Abstract base of all cabling nodes: parent link, child list, three descriptions and an upstream
 * cable count.
 */
using System.Collections.ObjectModel;
using System.Runtime.Serialization;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public abstract class CablingObject
{
  /// <summary>
  /// IsReference makes the serializer write repeated objects as id references, so parent links back
  /// into the tree do not recurse.
  /// </summary>
  [DataMember]
  private CablingObject parent;

  [DataMember]
  protected ObservableCollection<CablingObject> children;

  [DataMember]
  public CommonDescriptionWithDefaultsProp DescriptionProp { get; private set; } = new CommonDescriptionWithDefaultsProp();

  [DataMember]
  public CommonDescriptionProp Description2Prop { get; private set; } = new CommonDescriptionProp();

  [DataMember]
  public CommonDescriptionProp Description3Prop { get; private set; } = new CommonDescriptionProp();

  [DataMember]
  public int NumUpstreamCables { get; protected set; }
}
