/*
 * Holds another component's name, mark and numeric settings. Duplicate returns a shallow field
 * copy, which PlantNode.Duplicate makes for each entry.
 */
namespace VelbeTro {
  [DataContract(IsReference = true)]
  public class OtherComp {
    [DataMember] public string ocp_name;
    [DataMember] public string ocp_mark;
    [DataMember] public long ocp_w_diss;
    [DataMember] public short ocp_w_type;
    [DataMember] public short ocp_w_k;
    [DataMember] public short ocp_frameId;
    public OtherComp() { }
    public OtherComp Duplicate() {
      return this.MemberwiseClone() as OtherComp;
    }
  }
}
