namespace dalviVo;

// Switch Core List Functions

public class TeTips
{
    public string tips;
}

public class TtTips : Dictionary<int, TeTips> { }
