// Type definition: module

namespace dalviVo;

// Switch Core List Functions

public class TeSwtAux
{
    public SwtAux val;
    public string desc;
    public string descActi9;

    public TeSwtAux(SwtAux v, string d, string d9)
    {
        val = v;
        desc = d;
        descActi9 = d9;
    }
}

public class TtSwtAux : Dictionary<int, TeSwtAux> { }
