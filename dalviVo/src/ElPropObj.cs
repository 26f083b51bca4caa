using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// Object variant: null means "no value".
    /// </summary>
    [DataContract(IsReference = true)]
    public abstract class ElPropObj : IElProp, IHasHTMLHelp
    {
        // attributi -----------------------------------------------------------
        protected const object userValueNone = null;
        protected int ret;
        [IgnoreDataMember]
        public TClcMeth clcMeth;
        [DataMember]
        public object valUser;
        [IgnoreDataMember]
        public object val;
        [IgnoreDataMember]
        private TValState valState;   // stato
        [IgnoreDataMember]
        private TVisState visState;   // visibilità

        //cosa deve fare ciascuna prop all'inizio della calcolo
        protected bool CalcBegin(bool senCond, bool depCond, bool visCond)
        {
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


            // Equals compares by value, so equal boxed values that are different instances count
            // as equal.
            if (!UserValueSet() || Equals(val, valUser))
                valState = TValState.valOk;
            else
                if (val != userValueNone)
                valState = TValState.valCalc;
            else
                if (val == userValueNone)
                valState = TValState.valFail;
            if (VisState != TVisState.visOk)
                return;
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
        public ElPropObj()
        {
            // Null in both, so UserValueSet is false.
            valUser = val = userValueNone;
            clcMeth = TClcMeth.clcAuto;
            valState = TValState.valNone;
            visState = TVisState.visHidden;
        }
        public void ClearValues()
        {
            valUser = val = userValueNone;
            valState = TValState.valNone;
        }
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
            // Always empty by default; subclasses must override it to show the value.
            return "";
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
        public bool UserValueSet()//restituisce true se per quella proprietà c'è valore esplicito
        {
            // Reference comparison with null.
            return (valUser != userValueNone);
        }

        //mette il valore calcolato automaticamente nel valore esplicito
        public void ValToValUser()
        {
            valUser = val;
        }
        //serve a definire se è di sola lettura oppure no
        public bool IsReadOnly()
        {
            //restituisce vero se la cella in tabella 
            // deve esser sola lettura
            return (false);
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
