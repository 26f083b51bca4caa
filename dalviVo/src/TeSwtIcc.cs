/*
 * Defines rows of a type id, pole mask, inMax, rule, tens value, icu and three rifReg ints, kept
 * in a list so one typId may carry several rows, for example differing by pole mask or rule.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeSwtIcc
{
    public int typId;
    public SwtPoles polMsk;
    public double inMax;
    public SwtRule rulId;
    public int tens;
    public double icu;
    public int rifRegIo;
    public int rifRegIr;
    public int rifRegIi;

    /// <summary>
    /// Copies the nine arguments unchecked and in declaration order.
    /// </summary>
    public TeSwtIcc(int _typId, SwtPoles _polMsk, double _inMax, SwtRule _rulId, int _tens, 
                    double _icu,  int _rifRegIo, int _rifRegIr, int _rifRegIi)
    {
        typId = _typId;
        polMsk = _polMsk;
        inMax = _inMax;
        rulId = _rulId;
        tens = _tens;
        icu = _icu;
        rifRegIo = _rifRegIo;
        rifRegIr = _rifRegIr;
        rifRegIi = _rifRegIi;
    }
}

public class TtSwtIcc : List<TeSwtIcc> { }
