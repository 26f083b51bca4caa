// Type definition: module

namespace dalviVo;

// Switch Core List Functions

public class TeSwtIso
{
    public int isoSizId;
    public int swtTypId;
    public double icu;
    public bool triphase;

    /// <summary>
    /// Copies the arguments in field order with no validation.
    /// </summary>
    public TeSwtIso(int _isoSizId, int _swtTypId, double _icu, bool _triphase)
    {
        isoSizId = _isoSizId;
        swtTypId = _swtTypId;
        icu = _icu;
        triphase = _triphase;
    }
}
/// <summary>
/// List storage allows several rows for one isoSizId, such as one with triphase true and one false.
/// </summary>
public class TtSwtIso : List<TeSwtIso> { }
