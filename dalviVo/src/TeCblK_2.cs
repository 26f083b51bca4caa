namespace dalviVo;

// Cable Core List Functions

public class TeCblK_2    // Grouping derate
{
    public int Ref;
    public int typMsk;
    public CblLay layId;
    public int layers;
    public int layNum;
    public double K2;
}

public class TtCblK_2 : List<TeCblK_2> { }
