namespace dalviVo;

// Cable Core List Functions

public class TeCblLay
{
    public string desc;
}

public class TtCblLay : Dictionary<int, TeCblLay> { }
