namespace dalviVo;

// Cable Core List Functions

public class TeCblPos1
{
    public string desc;
}

public class TtCblPos1 : Dictionary<int, TeCblPos1> { }
