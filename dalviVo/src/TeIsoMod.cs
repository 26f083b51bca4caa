/*
 * Maps integer keys to entries describing a model through strings, a pole mask, integer ids and
 * priorities, and boolean flags. There is no constructor, so every field starts at its default
 * (null, 0 or false) until set, and a partly filled entry is not detected here.
 */
namespace dalviVo;

// Switch Isolator List Functions

public class TeIsoMod
{
    /// <summary>
    /// famId and coilGrpId are plain ints; nothing here checks that their values exist elsewhere.
    /// </summary>
    public int famId;
    public bool isDif;
    public string name;
    public string nameE;
    public string typicalTag;
    public string powerTagExtraCode;
    public string link;
    public string techSpecTag;
    public SwtPoles polMsk;
    public int vMax;
    public int priority;
    public int exePri;
    public int exePB;
    public int exeK;
    public int exeG;
    public int cmd;     // Main mechanism
    public int aux;     // Aux contact
    public int auxcom;  // Communication
    public int priUnCoo;
    public int coilGrpId;

    // Contact Card
    public bool acti9com;
    public bool pureDiff;
    public bool transferPact;
    public bool transferPactHMI;
    public bool obsolete;
    public bool photovoltaic_OK;
}

public class TtIsoMod : Dictionary<int, TeIsoMod> { } 
