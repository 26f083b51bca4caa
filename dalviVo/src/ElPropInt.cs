/*
 * Holds one integer calculation property: valUser is the value the user set, val the computed
 * value, and -1 marks either as absent. CalcBegin and CalcEnd bracket a calculation. CalcBegin
 * clears val, sets visibility and seeds val from valUser; CalcEnd grades val and adds reports to
 * the TCalcData list. Only valUser is serialized; val and the states come from the next
 * calculation.
 */
namespace dalviVo;

using System.Windows;
using System.Runtime.Serialization;

[DataContract(IsReference = true)]
public abstract class ElPropInt: IElProp, IHasHTMLHelp {
	public ElPropInt() {
		this.valUser = val = userValueNone;
		this.clcMeth = TClcMeth.clcAuto;
		this.valState = TValState.valNone;
		this.visState = TVisState.visHidden;
	}

	[IgnoreDataMember]
	public TValState ValState {
		get {
			return valState;
		}
		set {
			valState = value;
		}
	}
	[IgnoreDataMember]
	public TVisState VisState {
		get {
			return visState;
		}
		set {
				visState = value;
		}
	}
	[IgnoreDataMember]
	public TClcMeth clcMeth;
	[DataMember]
	public int valUser;
	[IgnoreDataMember]
	public int val;
	[IgnoreDataMember]
	public TValState valState;
	[IgnoreDataMember]
	TVisState visState;
	protected const int userValueNone = -1;
	protected int ret;

	protected bool CalcBegin(bool senCond, bool depCond, bool visCond) {
		this.val = userValueNone;
		// Any false condition gives 1 and all true gives 0. A false visCond alone still copies
		// valUser.
		VisState = (TVisState)(!senCond || !depCond || !visCond ? 1 : 0);		// 0 visOk, 1 visDisActive, 2 visHidden
		// Returning false leaves val at -1, which CalcEnd grades as failed.
		if (!senCond || !depCond)
			return false;
		this.val = this.valUser;
		return true;
	}

	public void ClearValues() {
		this.valUser = this.val = userValueNone;
		this.valState = TValState.valNone;
	}

	protected void CalcEnd(TCalcData cd) {
		// Example: valUser 5 and computed val 3 give valCalc and a yellow report. A val of -1
		// gives valFail whatever was set before, because that check runs last.
		if (!this.UserValueSet() || this.val == this.valUser) {
			this.valState = TValState.valOk;
		}
		else if (this.val != userValueNone) {
			this.valState = TValState.valCalc;
		}

		if (this.val == userValueNone) {
			this.valState = TValState.valFail;
		}

		// Properties that are disabled or hidden get a state but no report.
		if ((int)this.visState != 0)
			return;

		if (this.valState == TValState.valCalc && cd.repList != null)
			cd.repList.Add(new TReport(cd.calcObject, this, TErrorSeverity.Yellow, this.GetWarningMessage() ));
		if (this.valState == TValState.valFail && cd.repList != null)
			cd.repList.Add(new TReport(cd.calcObject, this, TErrorSeverity.Red, this.GetFailureMessage() ));
	}

	public virtual int calc(TCalcData dat) {
		return this.ret;
	}

	public virtual string ShowLabel(TCalcData dat) {
		return "";
	}

	public virtual string GetCategory() {
		return "";
	}

	public virtual string ShowData(TCalcData dat) {
		return this.val.ToString();
	}

	public virtual TEditData EditData(TCalcData dat) {
		return null;
	}

	public bool IsBrowsable() => this.visState == TVisState.visOk;
	public bool IsReadOnly() => false;
	public bool UserValueSet() => this.valUser != userValueNone;

	public static implicit operator int(ElPropInt prop) => prop.val;
	/// <summary>
	/// After this, the next CalcEnd finds val equal to valUser and grades it valOk.
	/// </summary>
	public void ValToValUser() => valUser = val;
	public virtual string GetHelp() {
		return "";
	}
	public virtual string GetUnit() {
		return "";
	}
	public virtual int GetIconSet() {
		return 0;
	}
	public virtual string GetWarningMessage() {
		return "Dato esplicito non valido";
	}
	public virtual string GetFailureMessage() {
		return "Nessun valore valido";
	}

	public virtual string GetWebSite() {
		return null;
	}
}
