/*
 * Holds one controller's catalogue data as init-only properties, all set by a single constructor.
 * The data is strings, booleans, integers, two HvacBus values, an HvacUsage and a list of (int,
 * string) pairs. TtHvacController collects these entries keyed by int. SupportFieldBus checks the
 * fieldBus flags against a requested combination. Deconstruct returns every constructor value in
 * constructor order, so callers can take an entry apart by position. PL is the one member outside
 * both the constructor and Deconstruct, and it stays writable after construction.
 */
using System.Collections.Generic;
using System.Xml.Serialization;


namespace dalviVo;

  /// <summary>
  /// Immutable catalogue entry for one controller. Being a record, equality compares every property
  /// by value, but pelnoviaExportPNs is a List, so two entries with equal contents in separate lists
  /// are not equal.
  /// </summary>
  public record TeHvacController : IHVACPelnoviaExportPartNumber
  {
  
    /// <summary>
    /// Copies each argument straight into its property with no validation, so null strings or a
    /// null list are stored as given; the parameter order here is the order that Deconstruct
    /// returns.
    /// </summary>
    public TeHvacController ( string model,
                 string techSpecTag,
                 string desc,
                 string descLong, 
                 string cadcode, 
                 string xaml, 
                 string dwg_sysambient, 
                 bool isCpu, 
                 bool isAS, 
                 int priority,
                 int priAmb,
                 int priUTA,
                 int priCT,
                 int maxExp,
                 int expGrp,
                 int AIaA,
                 int AIaB,
                 int AIp,
                 int DI,
                 int AO,
                 int DO,
                 int UIOasp,
                 int UIOa,
                 int UIOb,
                 int UIOmpc,
                 int UIOip,
                 int numReleais,
                 string releaisModel,
                 string releaisDesc,
                 HvacBus fieldBus,
                 HvacBus upstreamBus,
                 HvacUsage usage,
                 int watt,
                 int dinModules,
                 bool obsolete,
                 bool calculate,
                 bool forStandardApp,
                 bool integratedSensors, 
                 List<(int priority, string pelnoviaExportPN)> pelnoviaExportPNs)
    {
        this.model = model;
        this.techSpecTag = techSpecTag;
        this.desc = desc;
        this.descLong = descLong;
        this.cadcode = cadcode;
        this.xaml = xaml;
        this.dwg_sysambient = dwg_sysambient;
        this.isCpu = isCpu;
        this.isAS = isAS;
        this.priority = priority;
        this.priAmb = priAmb;
        this.priUTA = priUTA;
        this.priCT = priCT;
        this.maxExp = maxExp;
        this.expGrp = expGrp;
        this.AIaA = AIaA;
        this.AIaB = AIaB;
        this.AIp = AIp;
        this.DI = DI;
        this.AO = AO;
        this.DO = DO;
        this.UIOasp = UIOasp;
        this.UIOa = UIOa;
        this.UIOb = UIOb;
        this.UIOmpc = UIOmpc;
        this.UIOip = UIOip;
        this.numReleais =  numReleais;
        this.releaisModel = releaisModel;
        this.releaisDesc = releaisDesc;
        this.fieldBus = fieldBus;
        this.upstreamBus = upstreamBus;
        this.usage = usage;
        this.watt = watt;
        this.dinModules = dinModules;
        this.obsolete = obsolete;
        this.calculate = calculate;
        this.forStandardApp = forStandardApp;
        this.integratedSensors = integratedSensors;
        // The caller's list instance is kept, not copied, so adding to or removing from it later
        // changes this entry and how it compares to other entries.
        this.pelnoviaExportPNs = pelnoviaExportPNs; 
    }


    public string model { get ; init ; }

    public string techSpecTag { get ; init ; }

    public string desc { get ; init ; }

    public string descLong { get ; init ;}
  
    public string cadcode { get ; init; }

    public string xaml { get ; init ; }

    public string dwg_sysambient { get ; init ; }

    public bool isCpu { get ; init ; }

    public bool isAS { get ; init ; }

    public int priority { get ; init ; }

    public int priAmb { get ; init ; }

    public int priUTA { get ; init ; }

    public int priCT { get ; init ; }
  
    public int maxExp { get ; init ; }
    
    public int expGrp { get ; init ;}
    
    public int AIaA { get ; init ; }
    
    public int AIaB { get ; init ; }
    
    public int AIp { get ; init ; }
    
    public int DI { get ; init ; }
    
    public int AO { get ; init ; }

    public int DO { get ; init ; }
    
    public int UIOasp { get ; init ; }
    
    public int UIOa { get ; init ; }

    public int UIOb { get ; init ; }

    public int UIOmpc { get ; init ; }

    public int UIOip { get ; init ; }

    public int numReleais { get ; init ; }

    public string releaisModel { get ; init ; }

    public string releaisDesc { get ; init ; }

    public HvacBus fieldBus { get ; init ; }

    public HvacBus upstreamBus { get ; init ; }
    
    public HvacUsage usage { get ; init ; }

    public int watt { get ; init ; }

    public int dinModules { get ; init ; }

    public bool obsolete { get ; init ; }
    
    public bool calculate { get ; init ; }
    
    public bool forStandardApp { get ; init ; }
    
    public bool integratedSensors { get ; init ; }
    
    /// <summary>
    /// The tuple element names differ from the constructor's (priority, pelnoviaExportPN). Names
    /// are not part of a tuple's type, so the same list is read here through userVal and
    /// partNumber.
    /// </summary>
    public List<(int userVal, string partNumber)> pelnoviaExportPNs { get ; init ; }

    /// <summary>
    /// The constructor does not set it, so it starts at 0, and Deconstruct does not return it. As a
    /// public field it can change after construction, and record equality and with-expressions
    /// still include it.
    /// </summary>
    public int PL;
  
    public bool SupportFieldBus(HvacBus reqBus)
    {


        // True only when every bit of reqBus is also set in fieldBus. For example, fieldBus 0b0101
        // with reqBus 0b0100 masks to 0b0100, which equals reqBus, so true; reqBus 0b0110 masks to
        // 0b0100, so false. A reqBus of 0 always passes.
        if ((fieldBus & reqBus) == reqBus)
        {
            return true;
        }

        return false;
    }


    /// <summary>
    /// Lets callers write var (model, techSpecTag, …, pelnoviaExportPNs) = entry; the pattern must
    /// list all 39 variables in this same order.
    /// </summary>
    public void Deconstruct ( out string model,
                 out string techSpecTag,
                 out string desc,
                 out string descLong,
                 out string cadcode,
                 out string xaml,
                 out string dwg_sysambient,
                 out bool isCpu,
                 out bool isAS,
                 out int priority,
                 out int priAmb,
                 out int priUTA,
                 out int priCT,
                 out int maxExp,
                 out int expGrp,
                 out int AIaA,
                 out int AIaB,
                 out int AIp,
                 out int DI,
                 out int AO,
                 out int DO,
                 out int UIOasp,
                 out int UIOa,
                 out int UIOb,
                 out int UIOmpc,
                 out int UIOip,
                 out int numReleais,
                 out string releaisModel,
                 out string releaisDesc,
                 out HvacBus fieldBus,
                 out HvacBus upstreamBus,
                 out HvacUsage usage,
                 out int watt,
                 out int dinModules,
                 out bool obsolete,
                 out bool calculate,
                 out bool forStandardApp,
                 out bool integratedSensors,
                 out List<(int priority, string pelnoviaExportPN)> pelnoviaExportPNs)
    {
        model = this.model;
        techSpecTag = this.techSpecTag;
        desc = this.desc;
        descLong = this.descLong;
        cadcode = this.cadcode;
        xaml = this.xaml;
        dwg_sysambient = this.dwg_sysambient;
        isCpu = this.isCpu;
        isAS = this.isAS;
        priority = this.priority;
        priAmb = this.priAmb;
        priUTA = this.priUTA;
        priCT = this.priCT;
        maxExp = this.maxExp;
        expGrp = this.expGrp;
        AIaA = this.AIaA;
        AIaB = this.AIaB;
        AIp = this.AIp;
        DI = this.DI;
        AO = this.AO;
        DO = this.DO;
        UIOasp = this.UIOasp;
        UIOa = this.UIOa;
        UIOb = this.UIOb;
        UIOmpc = this.UIOmpc;
        UIOip = this.UIOip;
        numReleais = this.numReleais;
        releaisModel = this.releaisModel;
        releaisDesc = this.releaisDesc;
        fieldBus = this.fieldBus;
        upstreamBus = this.upstreamBus;
        usage = this.usage;
        watt = this.watt;
        dinModules = this.dinModules;
        obsolete = this.obsolete;
        calculate = this.calculate;
        forStandardApp = this.forStandardApp;
        integratedSensors = this.integratedSensors;
        // Hands out the stored list itself, so changes made through the deconstructed variable
        // reach this entry.
        pelnoviaExportPNs = this.pelnoviaExportPNs;
    }


}
