namespace dalviVo;

// Dif Core List Functions

public class TeDifMod
{
    public DifType type;
    public string name;
    public string nameE; // Name for language switch purposes.
    /// <summary>
    /// Holds no value used by these types.
    /// </summary>
    public string brief; // No implementation today
    public bool hasi2t;
    public int tdnRef;
    public int toroidRef;
    public int priority;
    public string typicalTag;
    public string nameEn; // From v4.2.0 2017-07-24
    public string briefEn;
    public int afddBitMask;
    /// <summary>
    /// If false, it cannot be used when com is chosen without AFDD.
    /// </summary>
    public bool comWithoutAfdd; // HMTU_6859: if false, cannot be used if com is selected but Afdd is not selected.
}

public class TtDifMod : Dictionary<int, TeDifMod> { }
