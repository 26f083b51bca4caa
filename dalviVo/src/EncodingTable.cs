/*
 * Holds small data records: a named, typed variable whose text value can be added to, selection
 * codes, nested journal lists of hash-tagged string entries, and list items. The journal and
 * selection classes are marked for data-contract serialization. Their copy constructors let
 * callers duplicate the records: the journal copies are deep, while the variable and code copies
 * copy fields.
 */
using System;
using System.Collections.Generic;

public class TVar {
  public UdilValType type;
  public string name, value;

  /// <summary>
  /// The private parameterless constructor leaves type at the enum's zero value and both strings
  /// empty.
  /// </summary>
  TVar() { type = 0; name = value = ""; }
  public TVar(TVar src) { type = src.type; name = src.name; value = src.value; }
  public TVar(UdilValType typ, string nam, string val) { type = typ; name = nam; value = val; }

  public bool Set(string val) { value = val; return true; }

  /// <summary>
  /// Combines val into value by type and returns true on every path; types without a case leave
  /// value unchanged. For example, INT "5" plus "3" gives "8", and STRING "a" plus "b" gives "a|b".
  /// </summary>
  public bool Add(string val) {
    switch (type) {
      case UdilValType.VT_INT:
        Int32 ii = 0;
        // A stored value that cannot be read as an Int32 counts as 0.
        try {
          ii = Convert.ToInt32(value);
        } catch { }
        // If val cannot be parsed, value keeps its old text, even when that text was itself
        // unparseable.
        try {
          ii += Convert.ToInt32(val);
          value = ii.ToString();
        } catch { }
        break;

      case UdilValType.VT_FLOAT:
        string xx = value;
        // Dots and commas become the current culture's decimal separator before parsing, so both
        // separators are read the same way.
        xx = xx.Replace(',', '.').Replace(".", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
        Double dd = 0;
        try {
          dd = Convert.ToDouble(xx);
        } catch { }
        xx = val;
        xx = xx.Replace(',', '.').Replace(".", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
        try {
          dd += Convert.ToDouble(xx);
        } catch { }
        // Unlike the integer case, value is always rewritten, so "1,5" plus "2.5" gives 4 and two
        // unparseable inputs give "0".
        value = dd.ToString();
        break;

      case UdilValType.VT_STRING:
        // The separator is only added between entries, so appending "b" to an empty value gives
        // "b".
        if (string.IsNullOrEmpty(value) == false)
          value += "|";
        value += val;
        break;
    }
    return true;
  }
  /// <summary>
  /// Matching is exact and case-sensitive, so "num" or null returns VT_UNDEFINED.
  /// </summary>
  static public UdilValType Str2Typ(string t) {
    if (t == "NUM") return UdilValType.VT_INT;
    if (t == "FLOAT") return UdilValType.VT_FLOAT;
    if (t == "STRING") return UdilValType.VT_STRING;
    return UdilValType.VT_UNDEFINED;
  }


}

/// <summary>
/// IsReference keeps object identity, so a code referenced twice is serialized once.
/// </summary>
[System.Runtime.Serialization.DataContract(IsReference = true)]
public class TSelCode {
  [System.Runtime.Serialization.DataMember]
  public string code;
  [System.Runtime.Serialization.DataMember]
  public int count;
  [System.Runtime.Serialization.DataMember]
  public string desc, discount;

  public TSelCode(string s, int c) { code = s; count = c; }

  public TSelCode(TSelCode src) { code = src.code; count = src.count; desc = src.desc; discount = src.discount; }

  }

[System.Runtime.Serialization.DataContract(IsReference = true)]
public class UdilJournalItem {
  [System.Runtime.Serialization.DataMember]
  public int hash;
  [System.Runtime.Serialization.DataMember]
  public string val;

  public UdilJournalItem(int _hash, string _val) { hash = _hash; val = _val; }
}

[System.Runtime.Serialization.DataContract(IsReference = true)]
public class UdilJournalList {
  [System.Runtime.Serialization.DataMember]
  public int hash;
  [System.Runtime.Serialization.DataMember]
  public List<UdilJournalItem> items;

  public UdilJournalList(int _hash) { hash = _hash; items = new List<UdilJournalItem>(); }
  /// <summary>
  /// Each item is rebuilt, so changing the copy's list or items leaves the source untouched.
  /// </summary>
  public UdilJournalList(UdilJournalList src)
  {
    hash = src.hash;
    items = new List<UdilJournalItem>();
    foreach (var item in src.items)
    {
      items.Add(new UdilJournalItem(item.hash, item.val));
    }
  }

}


public class UdilJournal {
  public List<UdilJournalList> lists;

  public UdilJournal() {
    lists = new List<UdilJournalList>();
  }

  /// <summary>
  /// Relies on the UdilJournalList copy constructor, so the copy shares no lists or items with src.
  /// </summary>
  public UdilJournal(UdilJournal src)
  {
    lists = new List<UdilJournalList>();
    foreach (UdilJournalList item in src.lists)
    {
      lists.Add(new UdilJournalList(item));
    }
  }
}



public class TListItem
    {
        public int id;
        public int hash;
        public int min;
        public int max;
        public int defVal;
        public string desc;
        public string targetVar;
        public bool selected;
        public bool visible;
        public bool isEdit;

        /// <summary>
        /// min, max, defVal and targetVar are left at their defaults and must be assigned
        /// separately.
        /// </summary>
        public TListItem(int _id, int _hash, string _desc, bool _selected, bool _visible)
        {
            id = _id;
            hash = _hash;
            desc = _desc;
            selected = _selected;
            visible = _visible;
            isEdit = false;
        }
    }
