using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// Base for properties holding a double: -1.0 marks "no value", so a real value of -1 cannot be
    /// told apart from an empty one.
    /// </summary>
    [DataContract(IsReference = true)]
    public abstract class ElPropDbl : IElProp, IHasHTMLHelp
    {
        // attributi -----------------------------------------------------------
        protected const double userValueNone = -1.0;
        protected int ret;
        //attributi ------------------------------------------------------
        [IgnoreDataMember]
        public      TClcMeth        clcMeth;
        [DataMember]
        public      double          valUser;
        [IgnoreDataMember]
        public      double          val;
        [IgnoreDataMember]
        public      TValState       valState;   // stato
        [IgnoreDataMember]
        private     TVisState       visState;   // visibilità

        [IgnoreDataMember]
        public TValState ValState { get => valState; set => valState = value; }
        [IgnoreDataMember]
        public TVisState VisState { get => visState; set => visState = value; }

        // operazioni comuni------------------------------------------
        //cosa deve fare ciascuna prop all'inizio della calcolo
        protected bool CalcBegin(bool senCond, bool depCond, bool visCond)
        {
            // Hidden unless all three conditions hold; the cast relies on visOk being 0 and the
            // hidden state 1.
            VisState = (TVisState)((senCond & depCond & visCond) ? 0 : 1);
            //per default il val prende il valore esplicito
            val = valUser;
            // When senCond is false the caller should skip its own calculation; val still keeps
            // the user value.
            if (!senCond)
                return false;
            return true;
        }
        //cosa deve fare ciascuna prop alla fine della calcolo
        protected void CalcEnd(TCalcData cd)
        {

            // Priority: no user value or the computed value matches it gives valOk; a different
            // computed value gives valCalc; -1 overrides both with valFail.
            if (!UserValueSet() || val == valUser)
                valState = TValState.valOk;
            else
                if (val != userValueNone)
                valState = TValState.valCalc;
            if (val == userValueNone)
                valState = TValState.valFail;
            // Hidden properties get a state but never add a report to the list.
            if (VisState != TVisState.visOk)
                return;
            // A computed value that overrode the user's explicit one raises a yellow warning;
            // repList may be null, in which case nothing is reported.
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
        //funzioni ----------------------------------------------------
        public ElPropDbl()
        {
            // Both start as "no value" so UserValueSet is false until the user sets one.
            valUser = val = userValueNone;
            clcMeth = TClcMeth.clcAuto;
            valState = TValState.valNone;
            // Hidden until the first CalcBegin works out visibility.
            visState = TVisState.visHidden;
        }
        public void ClearValues()
        {
            // Visibility and clcMeth are left as they were; only values and state are reset.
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
            // Exact comparison with -1.0; any other value, including 0, counts as set.
            return (valUser != userValueNone);
        }
        //mette il valore calcolato automaticamente nel valore esplicito
        public void ValToValUser()
        {
            // Makes the computed value explicit; if val is -1 this clears the user value instead.
            valUser = val;
        }
        public static implicit operator double(ElPropDbl prop)
        {
            // Throws NullReferenceException if prop is null.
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
