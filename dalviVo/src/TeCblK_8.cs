namespace dalviVo;

using System.Collections.Generic;

// Cable Core List Functions

public class TeCblK_8 // Thermal resistivity derate
{
    public double res;
    public string desc;
    public double K8Uni;
    public double K8Multi;
}

public class TtCblK_8 : Dictionary<int, TeCblK_8> { }
