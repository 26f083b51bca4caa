/*
 * Plain data holders: a TeEVCE record of public fields, a TtEVCE dictionary of them keyed by int,
 * typical item flags, and a TeTowns list.
 */
using System.Collections.Generic;
using dalviVo.ICabling.Models;
using dalviVo.ICabling.Models.Properties;


namespace dalviVo
{
  public class TeEVCE
  {
    public int pri;
    public int numTerminals;
    public bool isStatic;
    public string desc;
    public string desc_cad;
    public string code;
    public string techSpecTag;
  }

  public class TtEVCE : Dictionary<int, TeEVCE>
  {
  }

  /// <summary>
  /// Three independent settable members with defaults of null and false.
  /// </summary>
  public class TypicalItem
  {
    public string Name { get; set; }
    public bool AutoProposal { get; set; }
    public bool Discarded { get; set; }
  }

  public class TtTowns : List<TeTowns>
  {
  }
}
