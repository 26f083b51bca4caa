/*
 * Maps integer keys to entries with a Ref, a reg, an i2t flag and realMax and realMin; the
 * constructor takes realMax before realMin, so passing them the other way round goes unnoticed.
 */
namespace dalviVo;

// Cut Core List Functions

public class TeCutTsd
{
    public int Ref;
    public double reg;
    public bool i2t;
    public double realMax;
    public double realMin;

    public TeCutTsd(int _ref, double _reg, bool _i2t, double _realMax, double _realMin)
    {
        Ref = _ref;
        reg = _reg;
        i2t = _i2t;
        realMax = _realMax;
        realMin = _realMin;
    }
}

public class TtCutTsd : Dictionary<int, TeCutTsd> { }
