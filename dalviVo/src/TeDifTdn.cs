namespace dalviVo;

// Dif Core List Functions

public class TeDifTdn
{
    public int Ref;
    public double tdn;
    public bool i2t;
}

public class TtDifTdn : Dictionary<int, TeDifTdn> { }
