using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// TKnobs variant: unlike the others, val starts empty and takes the user value only when
    /// senCond and depCond both hold.
    /// </summary>
    public abstract class ElPropTKnobs: IElProp, IHasHTMLHelp
    {
        /*
            cosa deve fare ciascuna prop
            all'inizio della calcolo: 
            */
        protected bool CalcBegin(bool senCond, bool depCond, bool visCond)
        {
            VisState = (TVisState)((senCond & depCond & visCond) ? 0 : 1);
            //per default il val è vuoto
            val = new TKnobs() ;
            // depCond is also required here, whereas other variants check only senCond.
            if (!senCond || !depCond)
                return false;
            val = valUser;
            return true;
        }
        protected void CalcEnd(TCalcData cd)
        {


            // Same priority as the other variants: ok, then calc, with empty forcing fail.
            if (!UserValueSet() || val == valUser)
                valState = TValState.valOk;
            else
                if (!val.IsEmpty())
                valState = TValState.valCalc;
            // Overrides valOk whenever val is empty.
            if (val.IsEmpty())
                valState = TValState.valFail;
            // Hidden properties get no report.
            if (VisState != TVisState.visOk)
                return;
            // A yellow warning when the computed value replaced a set user value.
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
        public TKnobs valUser;
        [IgnoreDataMember]
        public TKnobs val;
        [IgnoreDataMember]
        //stati di valore
        private TValState valState;   // stato
        [IgnoreDataMember]
        //stato di visibilità
        private TVisState visState;   // visibilità
        [IgnoreDataMember]
        public TValState ValState { get => valState; set => valState = value; }
        [IgnoreDataMember]
        public TVisState VisState { get => visState; set => visState = value; }
        #endregion

        //funzioni ----------------------------------------------------
        //è la funzione che inizializza a riposo l'oggetto
        public ElPropTKnobs()
        {
            clcMeth = TClcMeth.clcAuto;
            valState = TValState.valNone;
            visState = TVisState.visHidden;
            // Empty instances so that the IsEmpty calls never hit null.
            val = new TKnobs();
            valUser = new TKnobs();
        }
        //il reset è come la funzione di setup
        public void ClearValues()
        {
            // Clears the values and the state but leaves the visibility as it was.
            val = new TKnobs();
            valUser = new TKnobs();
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
            // Throws if valUser is null.
            return (!valUser.IsEmpty());
        }
        //mette il valore calcolato automaticamente nel valore esplicito
        public void ValToValUser()
        {
            // May share the instance with val.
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
