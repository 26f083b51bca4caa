/*
 * Abstract property holding a user value of type T and a visibility flag defaulting to true.
 */
using System.Runtime.Serialization;
using dalviVo.ICabling.Models;


namespace dalviVo;

public abstract class ValuesListProp<T>
{
  [DataMember]
  public T ValUser { get; set; }

  [DataMember]
  public bool ShowProperty { get; set; } = true;
}
