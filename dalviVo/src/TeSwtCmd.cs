/*
 * Maps integer keys to entries pairing a SwtCommand value with two strings, desc and secad, all
 * set by the constructor.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeSwtCmd
{
    public SwtCommand val;
    public string desc;
    public string secad;

    public TeSwtCmd(SwtCommand v, string d, string s)
    {
        val = v;
        desc = d;
        secad = s;
    }
}

public class TtSwtCmd : Dictionary<int, TeSwtCmd> { }
