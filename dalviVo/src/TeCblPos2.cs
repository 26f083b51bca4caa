namespace dalviVo;

// Cable Core List Functions

public class TeCblPos2
{
    public int pos1Id;
    public string desc;
}

public class TtCblPos2 : Dictionary<int, TeCblPos2> { }
