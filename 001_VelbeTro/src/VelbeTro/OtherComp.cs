namespace VelbeTro {
  /// <summary>
  /// Value-only fields, so the memberwise copy in Duplicate is a full copy.
  /// </summary>
  public class OtherComp {
    public string ocp_name;
    public string ocp_mark;
    public long ocp_w_diss;
    public short ocp_w_type;
    public short ocp_w_k;
    public short ocp_frameId;
    public OtherComp() { }
    public OtherComp Duplicate() {
      return this.MemberwiseClone() as OtherComp;
    }
  }
}
