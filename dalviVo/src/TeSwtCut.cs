// Type definition: module

namespace dalviVo;

// Switch Core List Functions

public class TeSwtCut
{
    public int swtTypId;
    public int cutModId;
    /// <summary>
    /// Nothing here checks that cutMin is not above cutMax.
    /// </summary>
    public double cutMin;
    public double cutMax;
    public int priEng;
    public int priPha;
    public int priGen;
    public SwtPoles polMsk;
    public int refIo;
    public int refIi;
    public int refIr;
    public bool oldML;
    public bool newML;
    public bool obsolete;
}

/// <summary>
/// A list, not a dictionary, so several rows may share a swtTypId and cutModId pair, and there is
/// no key lookup.
/// </summary>
public class TtSwtCut : List<TeSwtCut> { }
