/*
 * Defines rows linking swtModId, cutModId and difModId to a pole mask, vMin/vMax bounds and dif
 * settings, with two list types, TtSwtDif and TqSwtDif, over the same element.
 */
namespace dalviVo;

// Dif Core List Functions

using System.Runtime.CompilerServices;

public class TeSwtDif
{
    public int swtModId;
    public int cutModId;
    public SwtPoles polMsk;
    public double inCutMax;
    public int vMin;
    public int vMax;
    public int difModId;
    public int difClsId;
    public TKnobs.KnobType difRegKnob;
    public double difRegVal;
    public DifCat difCatMsk;
    public string regDesc;
    /// <summary>
    /// Two independent flags, so one row may be valid for both, one or neither.
    /// </summary>
    public bool validFor3FUPS;
    public bool validFor1FUPS;
}

public class TtSwtDif : List<TeSwtDif> { }
public class TqSwtDif : List<TeSwtDif> { }
