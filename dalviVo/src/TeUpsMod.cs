/*
 * Holds UPS entries keyed by int with many public fields and no constructor, a small id and pri
 * pair collected in a list, and battery entries keyed by int. Because neither entry class has a
 * constructor, every string starts null, every number 0 and every flag false until set, and
 * nothing here enforces that related fields are filled together.
 */
namespace dalviVo;

// UPS Core List Functions

public class TeUpsMod
{
    public string desc;
    public string technology;
    public string techSpecTag;
    public int phasesIn;
    public int phasesOut;
    public int kva;
    public int supplyLines;
    public int thdi;
    public int watt;
    public int wtot;
    public double cosPhi;
    public int timeSet;
    public double R4;
    public double X4;
    public double efficiency;

    /// <summary>
    /// These four strings are separate fields with no default, so each is null until assigned.
    /// </summary>
    public string exp_mod;
    public string exp_vi;
    public string exp_vu;
    public string exp_pn;

    public bool emergency;
    public bool isDC;
    public int aclMax;
    public string dwg;
    public string code;
    public string codeBatt;
    public string codeSvc;
    public string codeSvcMLD;
    public string udil;
    public int pri;

    public int swtUpMinIn; // Using function getSwtSlowUpMinIn
    public int swtUpMaxIn; // Using function getSwtSlowUpMaxIn

    public int maxFeeders;
    public int mldMask;
    public double autonomy;
    public double econversion; // EconversionEfficiency
    
    public double swtDifSet; // In mA
    public bool hasNetworkCard;
    public bool hasContactCard;
    public bool obsolete;
}

public class TtUpsMod : Dictionary<int, TeUpsMod> { }

public class TeUpsModRef
{
    public int id;
    public int pri;

    /// <summary>
    /// Copies id and pri unchecked; TqUpsModRef is a list, so duplicate ids are allowed and
    /// insertion order is kept.
    /// </summary>
    public TeUpsModRef(int _id, int _pri)
    {
        id = _id;
        pri = _pri;
    }
}

public class TqUpsModRef : List<TeUpsModRef> { }

// UPS Batteries List functions
public class TeUpsBatt
{
    /// <summary>
    /// TeUpsBatt has no constructor either, so its strings start null and its ints 0.
    /// </summary>
    public string batt;
    public string battCad;
    public int setId;
    public int runtime;
}

public class TtUpsBatt : Dictionary<int, TeUpsBatt> { }
