/*
 * Maps integer keys to entries holding a Ref, a reg and an In value, all set by the constructor;
 * Ref is separate from the key.
 */
namespace dalviVo;

// Cut Core List Functions

public class TeCutIo
{
    public int Ref;
    public double reg;
    public double In;
    public TeCutIo(int _ref, double _reg, double _in)
    {
        Ref = _ref;
        reg = _reg;
        In = _in;
    }
}

public class TtCutIo : Dictionary<int, TeCutIo> { }
