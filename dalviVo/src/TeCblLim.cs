/*
 * Defines rows of integer ids plus two doubles, minIsiz and icc, kept in a list rather than a
 * dictionary, so rows keep insertion order and the same ids may appear on several rows.
 */
namespace dalviVo;

// Cable Core List Functions

public class TeCblLim
{
    public int swtModId;
    public int swtTypId;
    public int cutModId;
    public int coaId;
    public int metalId;
    public int tens3;
    public double minIsiz;
    public int secId;
    public double icc;
}

public class TtCblLim : List<TeCblLim> { }
