/*
 * Maps integer keys to entries with a Ref, a double reg and an i2t flag, all set by the
 * constructor.
 */
namespace dalviVo;

// Cut Core List Functions

public class TeCutTg
{
    public int Ref;
    public double reg;
    public bool i2t;

    public TeCutTg(int _ref, double _reg, bool _i2t)
    {
        Ref = _ref;
        reg = _reg;
        i2t = _i2t;
    }
}

public class TtCutTg : Dictionary<int, TeCutTg> { }
