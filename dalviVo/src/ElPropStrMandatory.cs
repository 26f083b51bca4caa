/*
 * Specializes the string property so that an empty calculated value always fails. Its CalcEnd
 * repeats the base state rules but tests emptiness on its own. Both the typed and the object-typed
 * value interfaces read and write the same val and valUser fields.
 */
using System.Runtime.Serialization;

namespace dalviVo
{
    [DataContract(IsReference = true)]
    public abstract class ElPropStrMandatory : ElPropStr, IElPropValue<string>, IElPropValue
    {
        protected override void CalcEnd(TCalcData cd)
        {


            // String == compares contents, so a result equal to the user text stays valOk; with no
            // user value set, this branch is taken whatever val holds.
            if (!UserValueSet() || val == valUser)
                valState = TValState.valOk;
            else
                if (val != userValueNone)
                valState = TValState.valCalc;
            // Not an else branch, so it overrides valOk: if valUser is empty, CalcBegin copies it
            // into val, the first branch sets valOk and this line turns it into valFail.
            if(val == userValueNone)
                valState = TValState.valFail;
            // A hidden property still gets its state, but no report is added.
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
        #region IElPropValue
        [IgnoreDataMember]
        public string Val { get => val; set => val = value; }
        [IgnoreDataMember]
        public string ValUser { get => valUser; set => valUser = value; }

        // NB: Alternativa "assolutamente" inutile 
        // si poteva rendere covariante la specializzazione di Val (valore che si attende di settare)
        // e rendere stupidamente il getter virtuale.
        object IElPropValue.Val
        {
            get
            {
                return val;
            }
            set
            {
                // The cast throws InvalidCastException for a non-string object; null passes
                // through as null.
                val = (string)value;
            }
        }
        object IElPropValue.ValUser
        {
            get
            {
                return valUser;
            }
            set
            {
                valUser = (string)value;
            }
        }
        #endregion // IElPropValue
    }
}
