namespace dalviVo;

// Cable Core List Functions

public class TeCblK_1 // Underground temperature derate in cable installation depth
{
    public bool underground;
    public int coaId;
    public int temp;
    public double K1;
}

public class TtCblK_1 : List<TeCblK_1> { }
