// Type definition: switch

namespace dalviVo;

// Cut Core List Functions


public class TeCutMod
{
    public CutType type;
    public string name;
    /// <summary>
    /// These int fields are stored exactly as passed; the constructor performs no range or
    /// existence check on them.
    /// </summary>
    public int sizeRef;
    public int rgMref;
    public SwtPoles relMsk;
    public int diffT;
    public int trRef;
    public int tsdRef;
    public int iiRef;
    public int igRef;
    public int tgRef;
    public bool mt;
    public bool peOpt;
    public bool engClass;
    public bool logicSel;
    public int tolerance;
    public int kSiz;
    public int curveType;
    public int comAux;
    public int digitalMods;
    public int showPri;

    /// <summary>
    /// Every field is set here, but the parameter order differs from the field declarations: _pe
    /// fills peOpt, and _tolerance and _kSiz come before _engClass, _curveType and _logicSel, which
    /// in turn precede _comAux. Positional calls must therefore follow this signature, not the
    /// field list, or values of matching type (such as the ints tolerance, kSiz and curveType) land
    /// in the wrong fields without any error.
    /// </summary>
    public TeCutMod(CutType _type, string _name, int _sizeRef, int _rgMref, SwtPoles _relMsk, int _diffT, int _trRef, 
                    int _tsdRef, int _iiRef, int _igRef, int _tgRef, bool _mt, bool _pe, int _tolerance, int _kSiz, 
                    bool _engClass, int _curveType, bool _logicSel, int _comAux, int _digitalMods, int _showPri)
    {
        type = _type;
        name = _name;
        sizeRef = _sizeRef;
        rgMref = _rgMref;
        relMsk = _relMsk;
        diffT = _diffT;
        trRef = _trRef;
        tsdRef = _tsdRef;
        iiRef = _iiRef;
        igRef = _igRef;
        tgRef = _tgRef;
        mt = _mt;
        peOpt = _pe;
        tolerance = _tolerance;
        kSiz = _kSiz;
        engClass = _engClass;
        curveType = _curveType;
        logicSel = _logicSel;
        comAux = _comAux;
        digitalMods = _digitalMods;
        showPri = _showPri;
    }
}

public class TtCutMod : Dictionary<int, TeCutMod> { }
