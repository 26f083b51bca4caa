/*
 * Abstract base of end users; each subclass supplies the average distance property.
 */
using System.Runtime.Serialization;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo.ICabling.Models;

[DataContract(IsReference = true)]
public abstract class CablingEndUser : CablingObject
{
  [DataMember]
  public abstract EndUserAverageDistanceProp AverageDistanceProp { get; protected set; }
}
