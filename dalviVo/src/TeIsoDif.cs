/*
 * Defines rows with an isoModId, a pole mask, an inCutMax, vMin/vMax bounds and dif settings,
 * stored in lists; TqSwtIso and TqIsoDif are further list types over TeSwtIso and TeIsoDif.
 */
namespace dalviVo;

// Switch Isolator List Functions

public class TeIsoDif
{
    public int isoModId;
    public SwtPoles polMsk;
    public double inCutMax;
    public int vMin;
    public int vMax;
    public int difClsId;
    public TKnobs.KnobType difRegKnob;
    public double difRegVal;
    public DifCat difCatMsk;
    /// <summary>
    /// validSizes is a single string, so a check against it must first parse it.
    /// </summary>
    public string validSizes;
}

public class TtIsoDif : List<TeIsoDif> { }
public class TqSwtIso : List<TeSwtIso> { }
public class TqIsoDif : List<TeIsoDif> { }
