/*
 * End user described by a plain cable count plus an average distance.
 */
using System.Runtime.Serialization;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public class CablingGenericUser : CablingEndUser
{
  [DataMember]
  public GenericUserNumCablesProp NumCablesProp { get; private set; } = new GenericUserNumCablesProp();

  /// <summary>
  /// Overrides the abstract base member with a new instance per user.
  /// </summary>
  [DataMember]
  public override EndUserAverageDistanceProp AverageDistanceProp { get; protected set; } =
    new EndUserAverageDistanceProp();
}
