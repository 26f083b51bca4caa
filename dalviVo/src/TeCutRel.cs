namespace dalviVo;

// Cut Core List Functions

public class TeCutRel
{
    public string desc;

    public TeCutRel(string _desc)
    {
        desc = _desc;
    }
}

public class TtCutRel : Dictionary<int, TeCutRel> { }
