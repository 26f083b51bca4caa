namespace dalviVo;

// Cable Core List Functions

public class TeCblK_7 // Underground K thermal resistivity derate
{
    public double depth; // Meters
    public double K7;
}

public class TtCblK_7 : Dictionary<int, TeCblK_7> { }
