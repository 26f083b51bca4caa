/*
 * Maps integer keys to entries with a SwtExe value, an int pri, and code and desc strings, filled
 * in that order by the constructor.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeSwtExe
{
    public SwtExe val;
    public int pri;
    public string code;
    public string desc;

    public TeSwtExe(SwtExe v, int p, string c, string d)
    {
        val = v;
        pri = p;
        code = c;
        desc = d;
    }
}

public class TtSwtExe : Dictionary<int, TeSwtExe> { }
