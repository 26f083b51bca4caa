/*
 * Each nested class overrides calc as the program's properties do, with chosen computed values,
 * and the tests read ValState. It is valOk when the value stands, valCalc when a set user value
 * differs from it, and valFail in the failure cases shown. Reports land in TCalcData.repList:
 * yellow for an overridden user value and red for a failure.
 */
namespace dalviVo.Tests;

/// <summary>
/// The ElProp* framework: a calc override, as the program's properties write it, runs between
/// CalcBegin and CalcEnd; the state and the reports come from the value and the user value.
/// </summary>
public class PropertyTests
{
    // Each subclass puts `computed` in val, as a host property's calc would.
    class Dbl : ElPropDbl
    {
        /// <summary>
        /// show is CalcBegin's third flag; false makes the property not browsable, and its failure
        /// then reports nothing.
        /// </summary>
        public double computed; public bool show = true;
        public override int calc(TCalcData d) { if (CalcBegin(true, true, show)) val = computed; CalcEnd(d); return 0; }
    }
    class Int : ElPropInt
    {
        /// <summary>
        /// dep is CalcBegin's second flag; false leaves val at -1 and the state valFail.
        /// </summary>
        public int computed; public bool dep = true;
        public override int calc(TCalcData d) { if (CalcBegin(true, dep, true)) val = computed; CalcEnd(d); return 0; }
    }
    class Str : ElPropStr
    {
        public string computed;
        public override int calc(TCalcData d) { CalcBegin(true, true, true); val = computed; CalcEnd(d); return 0; }
    }
    class Mandatory : ElPropStrMandatory
    {
        /// <summary>
        /// val is never written here; the test shows it takes the user value once one is set.
        /// </summary>
        public override int calc(TCalcData d) { CalcBegin(true, true, true); CalcEnd(d); return 0; }
    }
    class Obj : ElPropObj
    {
        public object computed;
        public override int calc(TCalcData d) { CalcBegin(true, true, true); val = computed; CalcEnd(d); return 0; }
    }
    class Sect : ElPropTCblSect
    {
        public TCblSect computed;
        /// <summary>
        /// A null computed leaves val as it was, so the first calc sees the empty default.
        /// </summary>
        public override int calc(TCalcData d) { CalcBegin(true, true, true); if (computed != null) val = computed; CalcEnd(d); return 0; }
    }
    class SwtId : ElPropTSwtId
    {
        public TSwtId computed;
        public override int calc(TCalcData d) { CalcBegin(true, true, true); val = computed; CalcEnd(d); return 0; }
    }

    [Fact]
    public void UserValueThatTheCalculationOverridesIsReported()
    {
        var board = new object();
        var data = new TCalcData(board);
        var prop = new Dbl { computed = 2.5 };
        prop.calc(data);
        Assert.Equal((TValState.valOk, 2.5), (prop.ValState, (double)prop));
        Assert.Empty(data.repList);
        Assert.True(prop.IsBrowsable());

        // The calc overrides the user value 1.5 with 2.5, giving valCalc and one yellow report
        // that names the calc object and the property.
        prop.valUser = 1.5;
        prop.calc(data);
        Assert.Equal(TValState.valCalc, prop.ValState);
        TReport report = data.repList.Single();
        Assert.Equal((board, (IElProp)prop, TErrorSeverity.Yellow, "Dato esplicito non valido"), (report.calcObject, report.prop, report.level, report.msg));

        // A computed -1 gives valFail and a second, red report.
        prop.computed = -1;
        prop.calc(data);
        Assert.Equal(TValState.valFail, prop.ValState);
        Assert.Equal(TErrorSeverity.Red, data.repList.Last().level);

        prop.show = false;
        prop.calc(data);
        Assert.False(prop.IsBrowsable());
        Assert.Equal(2, data.repList.Count);

        prop.computed = 4;
        // ValToValUser copies the calculated 4 into valUser.
        prop.calc(new TCalcData());
        prop.ValToValUser();
        Assert.Equal(4, prop.valUser);
        prop.ClearValues();
        Assert.Equal((false, TValState.valNone), (prop.UserValueSet(), prop.ValState));
    }

    [Fact]
    public void IntegerWithAFailedDependencyHasNoValue()
    {
        var data = new TCalcData(null, null);
        var prop = new Int { computed = 7, valUser = 7 };
        prop.calc(data);
        Assert.Equal((TValState.valOk, 7), (prop.ValState, (int)prop));
        prop.dep = false;
        prop.calc(data);
        // No report list: the failure is only in the state.
        Assert.Equal((TValState.valFail, -1), (prop.ValState, prop.val));
    }

    [Fact]
    public void EmptyStringFailsOnlyAgainstAUserValueUnlessMandatory()
    {
        var data = new TCalcData();
        var plain = new Str { computed = "" };
        // With no user value, the empty computed string is accepted.
        plain.calc(data);
        Assert.Equal(TValState.valOk, plain.ValState);
        plain.valUser = "NSX";
        plain.calc(data);
        Assert.Equal(TValState.valFail, plain.ValState);

        var mandatory = new Mandatory();
        // With neither value set, the mandatory string fails; a user value set through the untyped
        // interface becomes its value.
        mandatory.calc(data);
        Assert.Equal(TValState.valFail, mandatory.ValState);
        IElPropValue untyped = mandatory;
        untyped.ValUser = "A9";
        mandatory.calc(data);
        Assert.Equal(("A9", TValState.valOk), (untyped.Val, mandatory.ValState));
    }

    [Fact]
    public void ObjectValuesCompareByValue()
    {
        // The two 5s are boxed separately, so valOk shows the comparison is by value, not by
        // reference.
        var prop = new Obj { valUser = 5, computed = 5 };
        prop.calc(new TCalcData());
        Assert.Equal(TValState.valOk, prop.ValState);
        prop.computed = 6;
        prop.calc(new TCalcData());
        Assert.Equal(TValState.valCalc, prop.ValState);
    }

    [Fact]
    public void EmptyStructuredValueAlwaysFails()
    {
        var data = new TCalcData();
        var section = new Sect();
        // A new section holds no user value, and with nothing computed its empty value fails.
        Assert.False(section.UserValueSet());
        section.calc(data);
        Assert.Equal(TValState.valFail, section.ValState);
        section.computed = new TCblSect { sec = 16, num = 3 };
        section.calc(data);
        Assert.Equal(TValState.valOk, section.ValState);

        var swt = new SwtId { valUser = new TSwtId(1, 2, 3), computed = new TSwtId(1, 2, 3) };
        swt.calc(data);
        Assert.Equal(TValState.valOk, swt.ValState);
        // A different third field gives valCalc, and a default TSwtId fails.
        swt.computed = new TSwtId(1, 2, 4);
        swt.calc(data);
        Assert.Equal(TValState.valCalc, swt.ValState);
        swt.computed = new TSwtId();
        swt.calc(data);
        Assert.Equal(TValState.valFail, swt.ValState);
    }
}
