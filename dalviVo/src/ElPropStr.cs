using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// String variant: the empty string means "no value"; a null valUser still counts as set.
    /// </summary>
    [DataContract(IsReference = true)]
    public abstract class ElPropStr : IElProp, IHasHTMLHelp
    {
        // attributi -----------------------------------------------------------
        protected const string userValueNone = "";
        protected int ret;
        //attributi ------------------------------------------------------
        [IgnoreDataMember]
        public TClcMeth clcMeth;
        [DataMember]
        public string valUser;
        [IgnoreDataMember]
        public string val;
        [IgnoreDataMember]
        protected TValState valState;   // stato
        [IgnoreDataMember]
        protected TVisState visState;   // visibilità

        //cosa deve fare ciascuna prop all'inizio della calcolo
        protected bool CalcBegin(bool senCond, bool depCond, bool visCond)
        {
            // Same visibility rule as the double variant: visible only when all three conditions
            // are true.
            VisState = (TVisState)((senCond & depCond & visCond) ? 0 : 1);
            //per default il val prende il valore esplicito
            val = valUser;
            if (!senCond)
                return false;
            return true;
        }
        //cosa deve fare ciascuna prop alla fine della calcolo
        protected virtual void CalcEnd(TCalcData cd)
        {

            // Strings are compared by content here. An empty computed value gives valFail only
            // when the user set a value that differs from it.
            if (!UserValueSet() || val == valUser)
                valState = TValState.valOk;
            else
                if (val != userValueNone)
                valState = TValState.valCalc;
            else
                if (val == userValueNone)
                valState = TValState.valFail;
            // No report while hidden, although the state is still updated.
            if (VisState != TVisState.visOk)
                return;
            // A computed value that replaced a differing user value raises a yellow warning.
            if (valState == TValState.valCalc && cd.repList != null)
                cd.repList.Add(new TReport(
                    cd.calcObject,
                    this,
                    TErrorSeverity.Yellow,
                    GetWarningMessage()
                    ));
            // A red failure is raised only when a user value was set and the computed value is
            // empty.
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
        public ElPropStr()
        {
            // Starting with empty strings leaves UserValueSet false.
            valUser = val = userValueNone;
            clcMeth = TClcMeth.clcAuto;
            valState = TValState.valNone;
            visState = TVisState.visHidden;
        }
        public void ClearValues()
        {
            // Resets the value and the state, but not visibility or clcMeth.
            valUser = val = userValueNone;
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
            return val;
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
            // Ordinal comparison with "", so whitespace counts as a value.
            return (valUser != userValueNone);
        }
        //mette il valore calcolato automaticamente nel valore esplicito
        public void ValToValUser()
        {
            // Copies the computed value over the user value; copying "" clears the explicit value.
            valUser = val;
        }
        //serve a definire se è di sola lettura oppure no
        public bool IsReadOnly()
        {
            //restituisce vero se la cella in tabella 
            // deve esser sola lettura
            return (false);
        }
        public static implicit operator string(ElPropStr prop)
        {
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
