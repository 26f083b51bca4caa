using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// TIsoId variant with the same rules as the TSwtId one: emptiness comes from IsEmpty.
    /// </summary>
    public abstract class ElPropTIsoId : IElProp, IHasHTMLHelp
    {
        #region member_variables

        protected int ret;
        [IgnoreDataMember]
        public TClcMeth clcMeth;
        public TIsoId valUser;
        [IgnoreDataMember]
        public TIsoId val;
        [IgnoreDataMember]
        private TValState valState;   // stato
        [IgnoreDataMember]
        private TVisState visState;   // visibilità
        #endregion

        //cosa deve fare ciascuna prop all'inizio della calcolo
        protected bool CalcBegin(bool senCond, bool depCond, bool visCond)
        {
            // Visibility is worked out before the early return, so it is set even when the caller
            // skips the calculation.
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


            // Equality follows TIsoId's own == operator.
            if (!UserValueSet() || val == valUser)
                valState = TValState.valOk;
            else
                if (!val.IsEmpty())
                valState = TValState.valCalc;
            // An empty computed value always gives valFail and, when visible, a red report.
            if (val.IsEmpty())
                valState = TValState.valFail;
            if (VisState != TVisState.visOk)
                return;
            // A computed value differing from a set user value gives a yellow warning.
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
        public ElPropTIsoId()
        {
            clcMeth = TClcMeth.clcAuto;
            valState = TValState.valNone;
            visState = TVisState.visHidden;
            // Starting with empty instances keeps UserValueSet false and avoids null.
            val = new TIsoId();
            valUser = new TIsoId();

        }
        public void ClearValues()
        {
            // Replaces the instances rather than clearing them, so earlier references keep their
            // old content.
            val = new TIsoId();
            valUser = new TIsoId();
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
        //verifica se c'è il valore esplicito da associare alla proprietà
        public bool UserValueSet()//restituisce true se per quella proprietà c'è valore esplicito
        {
            // Relies on valUser never being null.
            return (!valUser.IsEmpty());
        }
        //mette il valore calcolato automaticamente nel valore esplicito
        public void ValToValUser()
        {
            // Copies a reference or a value, depending on what TIsoId is.
            valUser = val;
        }
        //questo serve per la tooltip
        public static implicit operator TIsoId(ElPropTIsoId prop)
        {
            // Used for the tooltip; throws if prop is null.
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
