namespace dalviVo;
using System;
using System.Collections.Generic;

/// <summary>
/// Row associated to Report element
/// </summary>
public class TReport: IEquatable<TReport> {
    public object calcObject;
    public IElProp prop;
    public TErrorSeverity level;
    public string msg;
	public bool found;

	public TReport(object _calcObject, IElProp _prop, TErrorSeverity _level, string _msg) {
        this.calcObject = _calcObject;
        this.prop = _prop;
        this.level = _level;
        this.msg = _msg;
		// found starts false on every new report.
		this.found = false;
    }

	public bool Equals(TReport other) {
		return this == other;
	}

	/// <summary>
	/// Two reports are equal when they refer to the same calculation object and the same property,
	/// compared by reference. Level and message are ignored, so Contains or Remove on a TReportList
	/// matches a row whatever its text.
	/// </summary>
	public static bool operator ==(TReport r1, TReport r2) {
		// Two nulls are equal; null against non-null is not.
		if ((object)r1 == null || (object)r2 == null)
			return (object)r1 == null && (object)r2 == null;
		else
			return r1.calcObject == r2.calcObject && r1.prop == r2.prop;
	}
	public static bool operator !=(TReport r1, TReport r2) => !(r1 == r2);
}

/// <summary>
/// Report element e.g. root TreeList
/// </summary>
public class TReportList: List<TReport> {
}

/// <summary>
/// Propriet&#224; globali istanziata da ogni oggetto che eredita da qualsiasi interfaccia.
/// </summary>
public class TCalcData {
	public int idx;
	/// <summary>
	/// Lista dei report generati dai calcoli.
	/// </summary>
	public TReportList repList;
	/// <summary>
	/// Specifica se è richiesto un report completo oppure ridotto di tutti o alcuni warning.0 tutti i dati;1 solo i dati che hanno generato errore;2 solo i dati che non hanno generato errore.
	/// </summary>
	public TRepMode repMode;
	/// <summary>
	/// Proprietà usata temporaneamente per passare dei risultati dei calcoli oppure segnali.
	/// </summary>
	public object calcObject;
	/// <summary>
	/// Specifica se è stata effettuata una modifica che richiede il calcolo delle prestazioni.
	/// </summary>
	public bool needsUIRefresh;
	/// <summary>
	/// Specifica se è stata effettuata una modifica che richiede il ridisegno dell'impianto nella vista grafica.
	/// </summary>
	public bool needsCoordRefresh;
	/// <summary>
	/// Specifica se è stata effettuata una modifica che richiede la richiesta di modifica dell'impianto nella vista grafica.
	/// </summary>
	public bool needCriticalRefresh;
	/// <summary>
	/// Specifica se sono state effettuate modifiche che hanno portato a oggetti non correttamente posizionati.
	/// </summary>
	public bool hasBadCoord;
	/// <summary>
	/// Specifica se uno o più elementi del progetto necessitano di essere ricalcolate
	/// </summary>
	public bool requestsRecalc;
	/// <summary>
	/// propert&#224; di calcolo richiesta, sia manualmente sia generata da un bulk editing
	/// </summary>
	public IElProp overrideCalcProp;

	/// <summary>
	/// Costruttore vuoto.
	/// </summary>
	public TCalcData() {
		// Default mode reports all rows; the other constructors use the same default unless a mode
		// is passed.
		this.idx = 0;
		this.repList = new TReportList();
		this.repMode = TRepMode.repAll;
		this.needsUIRefresh = false;
	}
	public TCalcData(object _calcObject) {
		this.idx = 0;
		this.repList = new TReportList();
		this.repMode = TRepMode.repAll;
		this.needsUIRefresh = false;
		this.calcObject = _calcObject;
	}
	public TCalcData(object _calcObject, TReportList _repList) {
		this.idx = 0;
		// The caller's list is shared, not copied, so reports added during calc show up in the
		// caller's list.
		this.repList = _repList;
		this.repMode = TRepMode.repAll;
		this.needsUIRefresh = false;
		this.calcObject = _calcObject;
	}

	/// <summary>
	/// idx is not set here and stays 0.
	/// </summary>
	private  TCalcData(TReportList _repList, TRepMode _repMode, object _calcObject) {
		this.repList = _repList;
		this.repMode = _repMode;
		this.needsUIRefresh = false;
		this.calcObject = _calcObject;
	}
}
/// <summary>
/// BulkEditor parameters
/// </summary>
public abstract class TEditData {
	protected TEditData() {
	}
}

public class TEditDataStr : TEditData {
	public TEditDataStr(int _maxLen = -1) {
		this.maxLen = _maxLen;
	}

	public int maxLen;
}
/// <summary>
/// classe utilizzata per inserire controlli di input da figli di questa classe.
/// Cosi' ne memorizzo uno solo invece di tanti quanta sono le proprieta' di calcolo.
/// </summary>
public class TEditDataInt : TEditData {
	/// <summary>
	/// incr defaults to 0, which means no step is given.
	/// </summary>
	public TEditDataInt(int _min = -1, int _max = -1, int _incr = 0) {
		this.min = _min;
		this.max = _max;
		this.incr = _incr;
	}

	public int min;
	public int max;
	public int incr;
}
public class TEditDataIntAsKnobs : TEditData {
	public TEditDataIntAsKnobs(int _min = -1, int _max = -1, int _incr = 0) {
		this.min = _min;
		this.max = _max;
		this.incr = _incr;
	}

	public int min;
	public int max;
	public int incr;
}
public class TEditDataDbl : TEditData {
	public TEditDataDbl(double _min = -1, double _max = -1, double _incr = 0) {
		this.min = _min;
		this.max = _max;
		this.incr = _incr;
	}

	public double min;
	public double max;
	public double incr;
}
public class TEditDataCmb : TEditData {
	public TEditDataCmb() {
		this.items = new List<TEditDataCmb.CmbItem>();
	}
	public class CmbItem {
		/// <summary>
		/// An empty desc makes ToString fall back to val's own text.
		/// </summary>
		public CmbItem(object _val, string _desc = "") {
			this.val = _val;
			this.desc = _desc;
		}

		public override string ToString() {
			if (desc != String.Empty)
				return desc;
			return val.ToString();
		}
		public object val;
		public string desc;
	}
		public List<CmbItem> items;

	public void AddData(object _val, string _desc = "") {
		this.items.Add(new CmbItem(_val, _desc));
	}
}
public class TEditDataCsc : TEditData {
	public TEditDataCsc() {
		this.items = new List<TEditDataCsc.CscItem>();
	}
	public class CscItem {
		public CscItem(TCblSect _val, double _Iz, double _kTot, double _k1, double _k2, double _k7, double _k8, double _ks, double _dV) {
			this.val = _val;
			this.Iz = _Iz;
			this.kTot = _kTot;
			this.k1 = _k1;
			this.k2 = _k2;
			this.k7 = _k7;
			this.k8 = _k8;
			this.ks = _ks;
			this.dV = _dV;
		}

		public TCblSect val;
		public double Iz { get; set; }
		public double kTot { get; set; }
		public double k1 { get; set; } // temperatura
		public double k2 { get; set; } // raggruppamento cavi
		public double k7 { get; set; } // inserimento cavo in tubo interrato
		public double k8 { get; set; } // posa interrata alla profondita' 0.5m
		/// <summary>
		/// ks accumulates the factors in use, in the order k1, k2, k7, k8.
		/// </summary>
		public double ks { get; set; } // fattore di riduzione (k1) / (k1 + k2) / (k1 + k2 + k7) / (k1 + k2 + k7 + k8)
		public double dV { get; set; } // caduta di potenziale
	}
	public List<CscItem> items;

	public void AddData(CscItem _val) {
		this.items.Add(_val);
	}
}
