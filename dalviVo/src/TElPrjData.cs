namespace dalviVo;

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Runtime.Serialization;
using System.Runtime.CompilerServices;
using System.ComponentModel;

/// <summary>
/// La classe rappresenta il progetto presente in memoria.
/// </summary>
[DataContract(IsReference = true)]
public class TElPrjData: IElObject, IElProject, INotifyPropertyChanged {
    /// <summary>
    /// Nome da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string name;
    /// <summary>
    /// Nome aggiuntivo da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string name2;
    /// <summary>
    /// Nome autore del file da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string creationName;
    /// <summary>
    /// Nome aggiuntivo autore del file da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string creationName2;
    /// <summary>
    /// Riferimento da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string reference;
    /// <summary>
    /// Cliente da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string customer;
    /// <summary>
    /// Cliente aggiuntivo da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string customer2;
    /// <summary>
    /// Riferimento del file da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string creationReference;
    /// <summary>
    /// Cliente delle impostazioni predefinite da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string creationCustomer;
    /// <summary>
    /// Cliente delle impostazioni predefinite aggiuntivo da utilizzare nell'intestazione.
    /// </summary>
    [DataMember]
    public string creationCustomer2;
    /// <summary>
    /// Data di inizio del file di progetto.
    /// </summary>
    [DataMember]
    public DateTime createDate;
    /// <summary>
    /// Data di fine del file di progetto.
    /// </summary>
    [DataMember]
    public DateTime expireDate;
    /// <summary>
    /// Data del file di progetto.
    /// </summary>
    [DataMember]
    public DateTime fileCreationDate;

    /// <summary>
    /// Stringa impostata attraverso la propriet&#224; NL_NOMINAL_VOLTAGE.
    /// </summary>
    [DataMember]
    public int tensTri;
    /// <summary>
    /// Stringa impostata attraverso la propriet&#224; NL_NOMINAL_VOLTAGE.
    /// </summary>
    [DataMember]
    public int tensMono;
    /// <summary>
    /// Stringa impostata attraverso la propriet&#224; NL_TYPE_OF_EARTHING.
    /// </summary>
    [DataMember]
    public TNeutralMode neutral;
    /// <summary>
    /// Stringa impostata attraverso la propriet&#224; NL_TYPE_OF_DISTRIBUTION.
    /// </summary>
    [DataMember]
    public TDistrMode distribution;
    /// <summary>
    /// Stringa impostata attraverso la propriet&#224; NL_SYSTEM_FREQUENCY.
    /// </summary>
    [DataMember]
    public int frequency;
    /// <summary>
    /// Not data members, so they are reset to their defaults after a load.
    /// </summary>
    private int state;
    private bool calc;
    /// <summary>
    /// Tensione concatenata.
    /// </summary>
    [DataMember]
    public int ul;
    /// <summary>
    /// Resistivit&#224; del rame.
    /// </summary>
    [DataMember]
    public double ra;
    /// <summary>
    /// Dichiarazione di conformit&#224; alla norma CEI 0-21.
    /// </summary>
    [DataMember]
    public bool cei021;
    /// <summary>
    /// Flag che specifica se calcolare le sezioni di protezione in base alle I2t
    /// delle condutture.
    /// </summary>
    [DataMember]
    public TExpWrdFlags expWrdFlags;
    /// <summary>
    /// Nome progettista da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string developer;
    /// <summary>
    /// Nome progettista aggiuntivo da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string developer2;
    /// <summary>
    /// Nome progettista aggiuntivo 2 da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string developer3;
    /// <summary>
    /// Nome lavoro da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string job;
    /// <summary>
    /// Nome lavoro aggiuntivo da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string job2;
    /// <summary>
    /// Nome lavoro aggiuntivo 2 da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string job3;
    /// <summary>
    /// Progetto a monte da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string prjAbove;
    /// <summary>
    /// Progetto a monte aggiuntivo da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string prjAbove2;
    /// <summary>
    /// Archivio da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string archive;
    /// <summary>
    /// Revisione da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string revision;
    [DataMember]
    public SwtPriorities swtPriorities;
    /// <summary>
    /// Excluded from serialization because swtPriorities already carries the value; without this it
    /// would be written twice.
    /// </summary>
    [IgnoreDataMember]
    public SwtPriorities SwtPriorities {
        get
        {
            return swtPriorities;
        }

        set
        {
            swtPriorities = value;
        }
    }
    /// <summary>
    /// Foglio da utilizzare nell'intestazione
    /// </summary>
    [DataMember]
    public string sheet;
    [DataMember]
    public ObservableCollection<TElPlnData> plnTree;
    /// <summary>
    /// Radice dell'albero degli impianti di tipo KNX.
    /// </summary>
    [DataMember]
    public ObservableCollection<KnxPlant> knxPlnTree;
    /// <summary>
    /// Lista KNX dei contatti.
    /// </summary>
    [IgnoreDataMember]
    public KnxContactList knxContactList;
    /// <summary>
    /// Progetto HVAC di tipo condizionamento.
    /// </summary>
    [DataMember]
    public HVACProject hvac;
    /// <summary>
    /// true se sono stati aggiunti codici TP1 ai dispositivi
    /// </summary>
    [DataMember]
    public bool usedKnxCounter;
    [DataMember]
    public bool usedHvacCounter;
    /// <summary>
    /// true se il prodotto in prova nella finestra di acquisto e' di tipo ML4.
    /// </summary>
    [DataMember]
    public bool newML4;
    /// <summary>
    /// true se il prodotto in prova nella finestra di acquisto e' obsoleto/sostituito.
    /// </summary>
    [DataMember]
    public bool allowObsoleteProducts;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportDwgCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportWordCalcCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportWordHvacCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportSpecAutoCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportSpecCustomCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportExcelCalcCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportExcelCablesCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportExcelKnxCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportExcelHvacCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportExcelHvacFieldPowCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportExcelIcablingCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportPelnoviaCount;
    /// <summary>
    /// Item count for the associated document type. Incremented whenever the document is saved.
    /// </summary>
    [DataMember]
    public int exportTypicalSchCount;
    /// <summary>
    /// true x esportare in ML5
    /// </summary>
    [DataMember]
    public bool lockMarks;
    /// <summary>
    /// true if this project uses the upgraded default cables position logic
    /// </summary>
    [DataMember]
    public bool newDefaultCblPoses;
    /// <summary>
    /// Private, but still serialized because of DataMember; ICablingProject is the notifying
    /// accessor.
    /// </summary>
    [DataMember]
    dalviVo.ICabling.Models.CablingProject iCablingProject;
    [IgnoreDataMember]
    public dalviVo.ICabling.Models.CablingProject ICablingProject { 
										get { return iCablingProject; }
										// The event fires only when the reference changes;
										// assigning the same instance is silent.
										set { if (value != iCablingProject) {
												iCablingProject = value;
												NotifyPropertyChanged();
											}
										}
									}

	/// <summary>
	/// GUID del progetto.
	/// </summary>
	[DataMember]
    public string guid { get; set; }

    /// <summary>
    /// NOT Used
    /// </summary>
    [DataMember]
    public string creationUID { get; set; }
    /// <summary>
    /// Last save UID
    /// </summary>
    [DataMember]
    public string lastSaveUID { get; set; }
    /// <summary>
    /// Files without this member load with 0.
    /// </summary>
    [DataMember(IsRequired = false)]
    public int ProjectVersion { get; set; }

    [IgnoreDataMember]
    public bool IsEmptyBTProject {
        get {
            return false;
        }
    }

    /// <summary>
    /// true if the project has power bars (with on mandatory general MPS)
    /// </summary>
    [IgnoreDataMember]
    public bool HasPowBars {
        get {
            // True only when there is more than one root bar; a single root counts as no power
            // bars.
            return plnTree.Count > 1;
        }
    }

    /// <summary>
    /// power bars count
    /// </summary>
    [IgnoreDataMember]
    public int PowBarsCount {
        get {
            return plnTree.Count;
        }
    }

    /// <summary>
    /// Gets the list of all power bars in the project including subnodes
    /// </summary>
    [IgnoreDataMember]
    public ObservableCollection<TElPlnData> GetFlatPlnList {
        get {
            // The result is a new collection on each read, so changes to it do not reach plnTree.
            List<TElPlnData> pList = new List<TElPlnData>();

            foreach (TElPlnData plnTreeEl in plnTree) {
                pList.Add(plnTreeEl);
                // Pre-order walk: each root comes immediately before its own descendants.
                pList.AddRange(plnTreeEl.GetFlatPlnList);
            }

            return new ObservableCollection<TElPlnData>(pList);
        }
    }

	[IgnoreDataMember]
	public ObservableCollection<TElPlnData> PlnTree {
		get {
			return this.plnTree;
		}
	}
	[IgnoreDataMember]
	public ObservableCollection<KnxPlant> KnxPlnTree {
		get {
			return this.knxPlnTree;
		}
	}

	/// <summary>
	/// Information about the marks of the BT plans in this project:
	///		progressive id of bar
	///		associated plan
	/// NB: give sense only after a forced recalc
	/// </summary>
	public class PlnMarkInfo {
        public TElPlnData pln;
        public int progId;

        public PlnMarkInfo(TElPlnData _pln, int _progId) {
            this.pln = _pln;
            this.progId = _progId;
        }
    }

	/// <summary>
	/// lista di tutte le sbarre
	/// </summary>
	[DataMember]
	TElPlantGroups plnGroups;			// albero elettrico
	[IgnoreDataMember]
	public TElPlantGroups PlnGroups {
		get {
			return plnGroups;
		}
	}

	[DataMember]
	public ElPrjPropUsrKu0 usrKu0;
    [DataMember]
	public ElPrjPropUsrKc0 usrKc0;
    [DataMember]
	public ElPrjPropUsrKe0 usrKe0;
    [DataMember]
	public ElPrjPropUsrMaxDv0 usrMaxDv0;
    [DataMember]
	public ElPrjPropSpdRod0 spdRod0;
    [DataMember]
	public ElPrjPropSpdRisk0 spdRisk0;
    [DataMember]
	public ElPrjPropRbxBus0 rbxBus0;
    [DataMember]
	public ElPrjPropPowLinSiz0 powLinSiz0;
    [DataMember]
	public ElPrjPropSwtRulId0 swtRulId0;
    [DataMember]
	public ElPrjPropSwtMaxMod0 swtMaxMod0;
    [DataMember]
	public ElPrjPropSwtMaxSca0 swtMaxSca0;
    [DataMember]
	public ElPrjPropSwtMinSca0 swtMinSca0;
    [DataMember]
	public ElPrjPropSwtNoPN0 swtNoPN0;
    [DataMember]
	public ElPrjPropSwtCutRelId0 swtCutRelId0;
    [DataMember]
	public ElPrjPropSwtCutRelId800 swtCutRelId800;
    [DataMember]
	public ElPrjPropSwtMinIr0 swtMinIr0;
    [DataMember]
	public ElPrjPropSwtKSize0 swtKSize0;
    [DataMember]
	public ElPrjPropSwtFrcDif0 swtFrcDif0;
    [DataMember]
	public ElPrjPropSwtDifClsId0 swtDifClsId0;
    [DataMember]
	public ElPrjPropSwtActi9Com0 swtActi9Com0;
    [DataMember]
	public ElPrjPropCntFNPolId0 cntFNPolId0;
    [DataMember]
	public ElPrjPropCblMetalId0 cblMetalId0;
    [DataMember]
	public ElPrjPropCblTemp0 cblTemp0;
    [DataMember]
	public ElPrjPropCblTempUnderground0 cblTempUnderground0;
    [DataMember]
	public ElPrjPropCblTypId0 cblTypId0;
    [DataMember]
	public ElPrjPropCblCoaId0 cblCoaId0;
    [DataMember]
	public ElPrjPropCblCPR0 cblCPR0;
    [DataMember]
	public ElPrjPropCblMarkId0 cblMarkId0;
    [DataMember]
	public ElPrjPropCblPosId0 cblPosId0;
    [DataMember]
	public ElPrjPropCblSecInv0 cblSecInv0;
    [DataMember]
	public ElPrjPropCblMaxPar0 cblMaxPar0;
    [DataMember]
	public ElPrjPropCblDvOnIb0 cblDvOnIb0;
    [DataMember]
	public ElPrjPropCblIzOverIb0 cblIzOverIb0;
    [DataMember]
	public ElPrjPropCblOptPE cblOptPE;

	/// <summary>
	/// Each default property is created only when null, so values read from a file are kept.
	/// LoadArrays captures these instances, so Init must run before it.
	/// </summary>
	private void Init() {
		usrKu0 = usrKu0 ?? new ElPrjPropUsrKu0();
		usrKc0 = usrKc0 ?? new ElPrjPropUsrKc0();
		usrKe0 = usrKe0 ?? new ElPrjPropUsrKe0();
		usrMaxDv0 = usrMaxDv0 ?? new ElPrjPropUsrMaxDv0();
		spdRod0 = spdRod0 ?? new ElPrjPropSpdRod0();
		spdRisk0 = spdRisk0 ?? new ElPrjPropSpdRisk0();
		rbxBus0 = rbxBus0 ?? new ElPrjPropRbxBus0();
		powLinSiz0 = powLinSiz0 ?? new ElPrjPropPowLinSiz0();
		swtRulId0 = swtRulId0 ?? new ElPrjPropSwtRulId0();
		swtMaxMod0 = swtMaxMod0 ?? new ElPrjPropSwtMaxMod0();
		swtMaxSca0 = swtMaxSca0 ?? new ElPrjPropSwtMaxSca0();
		swtMinSca0 = swtMinSca0 ?? new ElPrjPropSwtMinSca0();
		swtNoPN0 = swtNoPN0 ?? new ElPrjPropSwtNoPN0();
		swtCutRelId0 = swtCutRelId0 ?? new ElPrjPropSwtCutRelId0();
		swtCutRelId800 = swtCutRelId800 ?? new ElPrjPropSwtCutRelId800();
		swtMinIr0 = swtMinIr0 ?? new ElPrjPropSwtMinIr0();
		swtKSize0 = swtKSize0 ?? new ElPrjPropSwtKSize0();
		swtFrcDif0 = swtFrcDif0 ?? new ElPrjPropSwtFrcDif0();
		swtDifClsId0 = swtDifClsId0 ?? new ElPrjPropSwtDifClsId0();
		swtActi9Com0 = swtActi9Com0 ?? new ElPrjPropSwtActi9Com0();
		cntFNPolId0 = cntFNPolId0 ?? new ElPrjPropCntFNPolId0();
		cblMetalId0 = cblMetalId0 ?? new ElPrjPropCblMetalId0();
		cblTemp0 = cblTemp0 ?? new ElPrjPropCblTemp0();
		cblTempUnderground0 = cblTempUnderground0 ?? new ElPrjPropCblTempUnderground0();
		cblTypId0 = cblTypId0 ?? new ElPrjPropCblTypId0();
		cblCoaId0 = cblCoaId0 ?? new ElPrjPropCblCoaId0();
		cblCPR0 = cblCPR0 ?? new ElPrjPropCblCPR0();
		cblMarkId0 = cblMarkId0 ?? new ElPrjPropCblMarkId0();
		cblPosId0 = cblPosId0 ?? new ElPrjPropCblPosId0();
		cblSecInv0 = cblSecInv0 ?? new ElPrjPropCblSecInv0();
		cblMaxPar0 = cblMaxPar0 ?? new ElPrjPropCblMaxPar0();
		cblDvOnIb0 = cblDvOnIb0 ?? new ElPrjPropCblDvOnIb0();
		cblIzOverIb0 = cblIzOverIb0 ?? new ElPrjPropCblIzOverIb0();
		cblOptPE = cblOptPE ?? new ElPrjPropCblOptPE();
	}

	/// <summary>
	/// DataContractSerializer does not run constructors. Init is therefore the only place where
	/// members missing from an older file get their default objects.
	/// </summary>
	[OnDeserialized]
	public void OnDeserialized(StreamingContext context) {
		Init();
	}

	/// <summary>
	/// Field initializers are skipped on deserialization too. A file that lacks this member loads
	/// it as false, and only a newly constructed project gets true.
	/// </summary>
	[DataMember]
	public bool fileFormatHandlesObsoleteProducts = true;

	/// <summary>
	/// As above, this is true only for newly constructed projects. It is false for files that lack
	/// the member.
	/// </summary>
	[DataMember]
	public bool fileFormatHandlesNewSelfLamps = true;

	/// <summary>
	/// Init must come before LoadArrays, or the section arrays would hold nulls. plnTree stays null
	/// here until assigned elsewhere; HasPowBars, PowBarsCount and GetFlatPlnList all dereference
	/// it.
	/// </summary>
	public TElPrjData() {
		Init();

		plnTree = null;
		plnGroups = new TElPlantGroups(this);
		this.LoadArrays();
		// A new identifier is made only on construction. A deserialized project keeps its stored
		// guid because this constructor does not run.
		this.guid = Guid.NewGuid().ToString();
        this.newDefaultCblPoses = true;
	}

	/// <summary>
	/// These arrays are not data members and are not persisted. They are filled only by LoadArrays
	/// and hold references to the property objects current at that moment.
	/// </summary>
	IElProp[] prjSec0;
	IElProp[] prjSec1;
	IElProp[] prjSec2;
	IElProp[] prjSec3;
	IElProp[] prjSec4;
	IElProp[] prjAll;

	/// <summary>
	/// If any property object is replaced later, LoadArrays must be called again, or the arrays
	/// keep pointing at the old instances.
	/// </summary>
	public void LoadArrays() {
		prjSec0 = new IElProp[]{
			this.powLinSiz0
		};
		prjSec1 = new IElProp[]{
			this.usrKu0,
			this.usrKc0,
			this.usrKe0,
			this.usrMaxDv0,
			this.spdRod0,
			this.spdRisk0,
			this.rbxBus0,
		};
		prjSec2 = new IElProp[]{
			this.swtKSize0,
			this.swtRulId0,
			this.swtMaxMod0,
			this.swtMaxSca0,
			this.swtMinSca0,
			this.swtNoPN0,
			this.swtCutRelId0,
			this.swtCutRelId800,
			this.swtMinIr0,
			this.swtFrcDif0,
			this.swtDifClsId0,
			this.swtActi9Com0,
		};
		prjSec3 = new IElProp[]{
			this.cntFNPolId0,
		};
		prjSec4 = new IElProp[]{
			this.cblMetalId0,
			this.cblTemp0,
			this.cblTempUnderground0,
			this.cblTypId0,
			this.cblCoaId0,
			this.cblCPR0,
			this.cblMarkId0,
			this.cblPosId0,
			this.cblSecInv0,
			this.cblMaxPar0,
			this.cblDvOnIb0,
			this.cblIzOverIb0,
			this.cblOptPE,
		};
		// GetUpperBound(0) is Length - 1, so adding 5 (one per section) gives the total length:
		// 0+6+11+0+12+5 = 34 = 1+7+12+1+13. A new section needs both another term and one more
		// added to the constant.
		prjAll = new IElProp[prjSec0.GetUpperBound(0) + prjSec1.GetUpperBound(0) + prjSec2.GetUpperBound(0) + prjSec3.GetUpperBound(0) + prjSec4.GetUpperBound(0) + 5];
		// The copy follows section order 0 to 4, so prjAll lists the properties in that order.
		int i = 0;
		foreach (IElProp prop in prjSec0) {
			prjAll[i++] = prop;
		}
		foreach (IElProp prop in prjSec1) {
			prjAll[i++] = prop;
		}
		foreach (IElProp prop in prjSec2) {
			prjAll[i++] = prop;
		}
		foreach (IElProp prop in prjSec3) {
			prjAll[i++] = prop;
		}
		foreach (IElProp prop in prjSec4) {
			prjAll[i++] = prop;
		}
	}


	static double SQRT_3 = Math.Sqrt(3.0);


	/// <summary>
	/// Restituisce il numero di fasi in base alla modalit&#224; di distribuzione.
	/// </summary>
	public static int DmPhases(TDistrMode dm) {
		// Any mode not listed yields 0 phases, so callers must handle 0.
		switch (dm) {
			case TDistrMode.dmFN:
			case TDistrMode.dmFNpen:
				return 1;

			case TDistrMode.dmFF:
				return 2;

			case TDistrMode.dmFFF:
			case TDistrMode.dmFFFN:
			case TDistrMode.dmFFFNpen:
				return 3;

			default:
				return 0;
		}
	}

	public event PropertyChangedEventHandler PropertyChanged;
	protected void NotifyPropertyChanged([CallerMemberName] String propertyName = "") {
		PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
	}
}

public class ElPrjPropUsrKu0: ElPropDbl {
}

public class ElPrjPropUsrKc0: ElPropDbl {
}

public class ElPrjPropUsrKe0: ElPropDbl {
}

public class ElPrjPropUsrMaxDv0: ElPropDbl {
}

public class ElPrjPropSpdRod0: ElPropInt {
}

public class ElPrjPropSpdRisk0: ElPropInt {
}

public class ElPrjPropRbxBus0: ElPropInt {
}

public class ElPrjPropPowLinSiz0: ElPropInt {
}

public class ElPrjPropSwtRulId0: ElPropInt {
}

public class ElPrjPropSwtMaxMod0: ElPropDbl {
}

public class ElPrjPropSwtMaxSca0: ElPropDbl {
}

public class ElPrjPropSwtMinSca0: ElPropDbl {
}

public class ElPrjPropSwtNoPN0: ElPropInt {
}

public class ElPrjPropSwtCutRelId0: ElPropInt {
}

public class ElPrjPropSwtCutRelId800: ElPropInt {
}

public class ElPrjPropSwtMinIr0: ElPropDbl {
}

public class ElPrjPropSwtKSize0: ElPropDbl {
}

public class ElPrjPropSwtFrcDif0: ElPropInt {
}

public class ElPrjPropSwtDifClsId0: ElPropInt {
}

public class ElPrjPropSwtActi9Com0: ElPropInt {
}

public class ElPrjPropCntFNPolId0: ElPropInt {
}

public class ElPrjPropCblMetalId0: ElPropInt {
}

public class ElPrjPropCblTemp0: ElPropInt {
}

public class ElPrjPropCblTempUnderground0: ElPropInt {
}

public class ElPrjPropCblTypId0: ElPropInt {
}

public class ElPrjPropCblCoaId0: ElPropInt {
}

public class ElPrjPropCblCPR0: ElPropInt {
}

public class ElPrjPropCblMarkId0: ElPropInt {
}

public class ElPrjPropCblPosId0: ElPropInt {
}

public class ElPrjPropCblSecInv0: ElPropStr {
}

public class ElPrjPropCblMaxPar0: ElPropInt {
}

public class ElPrjPropCblDvOnIb0: ElPropInt {
}

public class ElPrjPropCblIzOverIb0: ElPropDbl {
}

public class ElPrjPropCblOptPE: ElPropInt {
}
