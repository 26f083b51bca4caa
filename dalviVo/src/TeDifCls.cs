namespace dalviVo;

// Dif Core List Functions

public class TeDifCls
{
    public string desc;
    public int priority;
    public bool def;
}

public class TtDifCls : Dictionary<int, TeDifCls> { }
