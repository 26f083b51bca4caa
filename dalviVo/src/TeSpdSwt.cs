namespace dalviVo;

// Surge Protection Systems Core List Functions

public class TeSpdSwt
{
    public int spdId;
    public int swtTypId;
    public double iccMax;
    public double In;
}

public class TtSpdSwt : Dictionary<int, TeSpdSwt> { }
