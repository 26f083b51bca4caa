using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// TCblSect variant: val is never set from valUser in CalcBegin; the subclass must set it.
    /// </summary>
    public abstract class ElPropTCblSect: IElProp, IHasHTMLHelp
    {
        protected bool CalcBegin(bool senCond, bool depCond, bool visCond)
        {
            // Writes the field directly; same rule: visible only when all three conditions hold.
            visState = (TVisState)((senCond & depCond & visCond) ? 0 : 1);
            //per default il val è vuoto
            val = new TCblSect();
            // Only senCond stops the calculation; depCond affects visibility alone.
            if (!senCond)
                return false;
            return true;
        }
        //cosa deve fare ciascuna prop alla fine della calcolo
        protected void CalcEnd(TCalcData cd)
        {


            // Reference equality: the state is ok only when val is the same instance as valUser,
            // for example after a subclass sets val = valUser.
            if (!UserValueSet() || ReferenceEquals(val, valUser))
                valState = TValState.valOk;
            else
                if (!val.IsEmpty())
                valState = TValState.valCalc;
            // An empty val overrides valOk and always fails.
            if (val.IsEmpty())
                valState = TValState.valFail;
            if (visState != TVisState.visOk)
                return;
            // Warnings and failures are only reported for visible properties with a non-null
            // repList.
            if (valState == TValState.valCalc && cd.repList != null)
                cd.repList.Add(new TReport(
                    cd.calcObject,
                    this,
                    TErrorSeverity.Yellow,
                    GetWarningMessage()
                    ));
            if (valState == TValState.valFail && cd.repList != null)
                cd.repList.Add(new TReport(
                    cd.calcObject,
                    this,
                    TErrorSeverity.Red,
                    GetFailureMessage()
                    ));

        }
        #region member_variables

        protected int ret;
        [IgnoreDataMember]
        public TClcMeth clcMeth;
        public TCblSect valUser;
        [IgnoreDataMember]
        public TCblSect val;
        [IgnoreDataMember]
        //stati di valore
        public TValState valState;   // stato
        [IgnoreDataMember]
        //stato di visibilità
        public TVisState visState;   // visibilità
        [IgnoreDataMember]
        public TValState ValState { get => valState; set => valState = value; }
        [IgnoreDataMember]
        public TVisState VisState { get => visState; set => visState = value; }
        #endregion

        //funzioni ----------------------------------------------------
        //è la funzione che inizializza a riposo l'oggetto
        public ElPropTCblSect()
        {
            clcMeth = TClcMeth.clcAuto;
            valState = TValState.valNone;
            visState = TVisState.visHidden;
            // Non-null instances from the start, so IsEmpty is safe.
            val = new TCblSect();
            valUser = new TCblSect();
        }
        //il reset è come la funzione di setup
        public void ClearValues()
        {
            // Fresh instances; visibility is kept.
            val = new TCblSect();
            valUser = new TCblSect();
            valState = TValState.valNone;
        }
        //calcola il valore di una proprietà 
        //in funzione di quelli delle proprietà da cui dipende
        public virtual int calc(TCalcData dat)
        {
            return ret;
        }
        
        //restituisce l'etichetta di visualizzazione
        public virtual string ShowLabel(TCalcData dat)
        {
            return "";
        }
        public virtual string GetCategory()
        {
            return "";
        }
        //restituisce la stringa piena da tabella da scrivere nella cella della tabella
        public virtual String ShowData(TCalcData dat)
        {
            return val.ToString();
        }
        //sottofinestra di editing specifica di ciascuna proprietà
        public virtual TEditData EditData(TCalcData dat)
        {
            return null;
        }
        //questo serve per la tooltip
        public static implicit operator TCblSect(ElPropTCblSect prop)
        {
            return prop.val;
        }
        public bool IsBrowsable()
        {
            //restituisce vero se la cella in tabelle 
            // deve esser visibile
            return (visState == TVisState.visOk);
        }
        public bool IsReadOnly()
        {
            //restituisce vero se la cella in tabella 
            // deve esser sola lettura
            return (false);
        }
        public bool UserValueSet()//restituisce true se per quella proprietà c'è valore esplicito
        {
            // Throws if valUser is null.
            return (!valUser.IsEmpty());
        }
        //mette il valore calcolato automaticamente nel valore esplicito
        public void ValToValUser()
        {
            // After this, val and valUser are the same instance, so the ReferenceEquals check in
            // CalcEnd passes.
            valUser = val;
        }
        #region endpointGetMethod
        public virtual string GetHelp()
        {
            return "";
        }
        public virtual string GetUnit()
        {
            return "";
        }
        public virtual int GetIconSet()
        {
            return 0;
        }
        public virtual string GetWarningMessage() { return "Dato esplicito non valido"; }
        public virtual string GetFailureMessage() { return "Nessun valore valido"; }
        public virtual string GetWebSite()
        {
            return null;
        }
        #endregion endpointGetMethod
    }
}
