using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// TSwtId variant: "no value" is decided by IsEmpty rather than by a marker constant.
    /// </summary>
    public abstract class ElPropTSwtId : IElProp, IHasHTMLHelp
    {
        #region member_variables

        protected int ret;
        [IgnoreDataMember]
        public TClcMeth clcMeth;
        public TSwtId valUser;
        [IgnoreDataMember]
        public TSwtId val;
        [IgnoreDataMember]
        private TValState valState;   // stato
        [IgnoreDataMember]
        private TVisState visState;   // visibilità
        #endregion

        //cosa deve fare ciascuna prop all'inizio della calcolo
        protected bool CalcBegin(bool senCond, bool depCond, bool visCond)
        {
            // Visible only when all three conditions hold.
            VisState = (TVisState)((senCond & depCond & visCond) ? 0 : 1);
            //per default il val prende il valore esplicito
            val = valUser;
            if (!senCond)
                return false;
            return true;
        }
        //cosa deve fare ciascuna prop alla fine della calcolo
        protected void CalcEnd(TCalcData cd)
        {


            // The meaning of == depends on how TSwtId defines equality.
            if (!UserValueSet() || val == valUser)
                valState = TValState.valOk;
            else
                if (!val.IsEmpty())
                valState = TValState.valCalc;
            // An empty computed value always fails, even with no user value, because this check
            // overrides valOk.
            if (val.IsEmpty())
                valState = TValState.valFail;
            if (VisState != TVisState.visOk)
                return;
            // Reports are only produced for a visible property and a non-null repList.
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
        [IgnoreDataMember]
        public TValState ValState { get => valState; set => valState = value; }
        [IgnoreDataMember]
        public TVisState VisState { get => visState; set => visState = value; }
        //funzioni ----------------------------------------------------
        public ElPropTSwtId()
        {
            clcMeth = TClcMeth.clcAuto;
            valState = TValState.valNone;
            visState = TVisState.visHidden;
            // Fresh empty instances, so val and valUser are never null after construction.
            val = new TSwtId();
            valUser = new TSwtId();
        }
        public void ClearValues()
        {
            // Resets the state but keeps the visibility.
            val = new TSwtId();
            valUser = new TSwtId();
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
            // Throws if valUser has been set to null.
            return (!valUser.IsEmpty());
        }
        //mette il valore calcolato automaticamente nel valore esplicito
        public void ValToValUser()
        {
            // Assigns by reference if TSwtId is a class, so val and valUser then share one
            // instance.
            valUser = val;
        }
        //questo serve per la tooltip
        public static implicit operator TSwtId(ElPropTSwtId prop)
        {
            // Implicit conversion used for the tooltip; throws if prop is null.
            return prop.val;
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
