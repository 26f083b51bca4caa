/*
 * Keeps rows of integer ids plus In and iccMax doubles in a list, so several rows can carry the
 * same ids and insertion order is kept.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeNrgLim
{
    public int tens;
    public int swtMod;
    public int swtTyp;
    public int cutMod;
    public int poles;
    public int cblCoa;
    public int cblTyp;
    public int cblMetal;
    public int secId;
    public double In;
    public double iccMax;
}

public class TtNrgLim : List<TeNrgLim> { }
