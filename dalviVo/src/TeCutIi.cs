/*
 * Maps integer keys to entries holding a Ref, a reg and an inMax, all set by the constructor; Ref
 * is stored apart from the dictionary key.
 */
namespace dalviVo;

// Cut Core List Functions

public class TeCutIi
{
    public int Ref;
    public double reg;
    public double inMax;

    public TeCutIi(int _ref, double _reg, double _inMax)
    {
        Ref = _ref;
        reg = _reg;
        inMax = _inMax;
    }
}

public class TtCutIi : Dictionary<int, TeCutIi> { }
