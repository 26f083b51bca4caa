/*
 * Holds rows of a vmax, dw and uw type ids with their In maxima and icu values, and a final icu,
 * available both keyed by int and as a plain list.
 */
namespace dalviVo;

using System.Collections.Generic;

public class TeSwtFil
{
    public int vmax;
    public int dwSwtTypId;
    public double dwSwtInMax;
    public double dwSwtIcu;
    public int uwSwtTypId;
    public double uwSwtInMax;
    public double uwSwtIcu;
    public double icu;
}

public class TtSwtFil : Dictionary<int, TeSwtFil> { }
public class TqSwtFil : List<TeSwtFil> { }
