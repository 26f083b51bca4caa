/*
 * Maps integer keys to model entries that bundle names and tags, a family id, priorities, exe, cmd
 * and aux settings, and flags. The single constructor assigns every field, so an entry built
 * through it has no field left at its default unless the caller passes one.
 */
namespace dalviVo;

// Switch Core List Functions

public class TeSwtMod
{
    public int famId;
    public string name;
    public string nameE;
    public string link;
    public string typicalTag;
    public string powerTagExtraCode;
    public string techSpecTag;
    public int priority;
    public int exePri;
    public int exePB;
    public int exeK;
    public int exeG;
    public int exeR;
    public int cmd;     // Main mechanism
    public int aux;     // Aux contact
    public int auxcom;  // Communication module
    public int coilGrpId;
    
    // Contact Card
    public bool acti9com;
    public bool specialIntDiff;
    public bool obsolete;
    public bool showDifRangeChoice;
    public bool photovoltaic_OK;
    public int afddBitMask;

    /// <summary>
    /// The parameter order does not follow the field order: _tag fills typicalTag, _acti9com comes
    /// before _auxcom, _link follows _specialIntDiff, and _powerTagExtraCode, _afddBitMask and
    /// _showDifRangeChoice sit near the end. Because many neighbouring parameters share int, bool
    /// or string types, a positional call that follows the field list compiles but stores values in
    /// the wrong fields, so call sites must match this signature exactly.
    /// </summary>
    public TeSwtMod(int _famId, string _name, string _nameE, string _tag, string _techSpecTag, int _priority, 
                    int _exePri, int _exePB, int _exeK, int _exeG, int _exeR, int _cmd, int _aux, bool _acti9com, int _auxcom, 
                    int _coilGrpId, bool _specialIntDiff, string _link, bool _obsolete, string _powerTagExtraCode, 
                    int _afddBitMask, bool _showDifRangeChoice, bool _photovoltaic_OK)
    {
        famId = _famId;
        name = _name;
        nameE = _nameE;
        typicalTag = _tag;
        techSpecTag = _techSpecTag;
        priority = _priority;
        exePri = _exePri;
        exePB = _exePB;
        exeK = _exeK;
        exeG = _exeG;
        exeR = _exeR;
        cmd = _cmd;
        aux = _aux;
        acti9com = _acti9com;
        auxcom = _auxcom;
        coilGrpId = _coilGrpId;
        specialIntDiff = _specialIntDiff;
        link = _link;
        obsolete = _obsolete;
        powerTagExtraCode = _powerTagExtraCode;
        afddBitMask = _afddBitMask;
        showDifRangeChoice = _showDifRangeChoice;
        photovoltaic_OK = _photovoltaic_OK;
    }
}

public class TtSwtMod : Dictionary<int, TeSwtMod> { }
