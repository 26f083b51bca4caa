namespace dalviVo;

// Surge Protection Systems Core List Functions

public class TeSpdLim
{
    public SpdType lim;
    public string desc;

    public TeSpdLim(SpdType l, string d)
    {
        lim = l;
        desc = d;
    }
}

public class TtSpdLim : Dictionary<int, TeSpdLim> { }
