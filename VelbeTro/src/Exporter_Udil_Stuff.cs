using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using selriLia;

/** 
 * a list of string values used by JL on list box
 */
[DataContract]
public class UdilJournalItem
{
    [DataMember] public int hash;
    [DataMember] public string val;
    /// <summary>
    /// Plain holder pair; the values are stored as given, with no check.
    /// </summary>
    public UdilJournalItem(int _hash, string _val)
    {
        hash = _hash;
        val = _val;
    }
}

/** 
 * a list of UdilJournalItem. Journal is composed of a list of 
 * UdilJournalList members
 */
[DataContract]
public class UdilJournalList
{
    [DataMember] public int hash;
    [DataMember] public List<UdilJournalItem> items;

    public UdilJournalList(int _hash)
    {
        hash = _hash;
        items = new List<UdilJournalItem>();
    }

    /// <summary>
    /// Copies every item into new objects, so later edits to src never reach this list.
    /// </summary>
    public UdilJournalList(UdilJournalList src)
    {
        hash = src.hash;
        items = new List<UdilJournalItem>();
        // deep copy
        foreach (UdilJournalItem ujt in src.items)
        {
            items.Add(new UdilJournalItem(ujt.hash, ujt.val));
        }
    }
}

public class UdilJournal
{
    public List<UdilJournalList> lists;
    public UdilJournal()
    {
        lists = new List<UdilJournalList>();
    }
}


////////////////////////////////////////////////////////////////////////////////
public class TVar
{
    public UdilValType type;
    public string name;
    public string value;

    private TVar() { type = UdilValType.VT_UNDEFINED; name = value = ""; }
    public TVar(TVar src) { type = src.type; name = src.name; value = src.value; }
    public TVar(UdilValType typ, string nam, string val) { type = typ; name = nam; value = val; }

    /** 
     * set value to val ('Set' case)
     * @param val the string value 
     * @retrun true on success
     */
    public bool Set(string val) { value = val; return true; }

    /** 
     * add value to val 
     * @param val the string value 
     * @retrun true on success
     * Apply the addition between type and contents
     */
    public bool Add(string val)
    {
        // Add merges val into value according to type; it always returns true, even when nothing
        // changed.
        int i; double d;
        string[] splits; bool already;

        switch (type)
        {
            case UdilValType.VT_INT:
                // This conversion sits outside the try, so a non-numeric current value throws to
                // the caller; only a bad val is swallowed and leaves value unchanged.
                i = Convert.ToInt32(value);
                try
                {
                    i += Convert.ToInt32(val);
                    value = i.ToString();
                }
                catch { }
                break;
            case UdilValType.VT_FLOAT:
                // Both conversions here are unguarded, so a bad number in either string throws.
                d = Convert.ToDouble(value);
                d += Convert.ToDouble(val);
                value = d.ToString();
                break;
            case UdilValType.VT_STRING:
                // try to add only if not already present
                splits = value.Split('|');
                already = false;
                foreach (string s in splits)
                {
                    if (s == val) { already = true; }
                }
                if (!already)
                {
                    // No leading separator when value is null or empty, so the first add yields
                    // just val.
                    if (!String.IsNullOrEmpty(value)) { value += '|'; }
                    value += val;
                }
                break;
        }
        return true;
    }


    /// <summary>
    /// Any tag other than NUM, FLOAT or STRING, including null, maps to VT_UNDEFINED.
    /// </summary>
    public static UdilValType Str2Typ(string t)
    {
        if (t == "NUM") { return UdilValType.VT_INT; }
        if (t == "FLOAT") { return UdilValType.VT_FLOAT; }
        if (t == "STRING") { return UdilValType.VT_STRING; }

        return UdilValType.VT_UNDEFINED;
    }

}

[DataContract]
public class TSelCode
{
    [DataMember] public string code;
    [DataMember] public int count;
    [DataMember] public string desc;
    [DataMember] public string discount;

    public TSelCode(string s, int c)
    {
        code = s;
        count = c;
    }

    public TSelCode(TSelCode src)
    {
        code = src.code;
        count = src.count;
        desc = src.desc;
        discount = src.discount;
    }
}
