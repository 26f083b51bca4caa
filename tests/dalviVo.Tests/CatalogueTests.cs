/*
 * Checks the catalogue look-ups that pick a device. Every Find here takes a requirement and the
 * key of the current choice, -1 for none, and returns a fitting key or -1. Valid and IsValid judge
 * a single entry. The terminal and switch look-ups read tables of the shared TMemDB.Instance, so
 * those tests clear and refill them first.
 */
namespace dalviVo.Tests;

/// <summary>
/// Look-ups on the in-memory catalogue tables, filled here as the program's loader fills them.
/// TMemDB.Instance is shared, so every test that fills it stays in this class.
/// </summary>
public class CatalogueTests
{
    /// <summary>
    /// Only the name, AC-1 and AC-3 ratings, pole mask, priority and the obsolete and pv flags
    /// vary; every other argument is fixed.
    /// </summary>
    static TeCtrMod Contactor(string name, double ac1, double ac3, int polMsk, int priority, bool obsolete = false, bool pv = false) =>
        new(name, name, "", 0, 0, name, "", "", ac1, ac3, 0, 0, 0, 0, 690, polMsk, false, false, 0, priority, obsolete, "", pv);

    [Fact]
    public void ContactorTerminalAndTripUnitLookups()
    {
        var contactors = new TtCtrMod {
            [1] = Contactor("CT25", 25, 9, 0b0110, 5),
            [2] = Contactor("CT40", 40, 18, 0b0100, 2),
            [3] = Contactor("CT63", 63, 40, 0b0100, 1, obsolete: true),
            [4] = Contactor("CT16", 16, 16, 0b0100, 0, pv: true),
        };
        // The lowest priority among the fitting models wins.
        Assert.Equal(2, contactors.Find(20, false, 0b0100, false, -1, false, false));
        // The current choice is kept while it fits.
        Assert.Equal(1, contactors.Find(20, false, 0b0100, false, 1, false, false));
        // A motor load needs the AC-3 rating; obsolete models only when allowed.
        Assert.Equal(-1, contactors.Find(20, true, 0b0100, false, -1, false, false));
        // Only CT63 reaches 20 on AC-3 (the others have 9, 18 and 16), so it is chosen once the
        // sixth argument admits obsolete models.
        Assert.Equal(3, contactors.Find(20, true, 0b0100, false, -1, true, false));
        // At 10 A every model's AC-1 rating suffices; with the last flag set, CT16 is returned,
        // the pv model with the lowest priority, 0.
        Assert.Equal(4, contactors.Find(10, false, 0b0100, false, -1, false, true));
        Assert.Equal(-1, contactors.Find(20, false, 0b0001, false, -1, false, false));
        Assert.Equal(-1, contactors.Find(-1.0, false, 0b0100, false, -1, false, false));

        // tCtrTer belongs to the shared instance, so it is cleared before its two rows link 2 to
        // terminals 10 and 11.
        TMemDB db = TMemDB.Instance;
        db.tCtrTer.Clear();
        db.tCtrTer[1] = new TeCtrTer(2, 10);
        db.tCtrTer[2] = new TeCtrTer(2, 11);
        var terminals = new TtTerMod {
            [10] = new TeTerMod("T1", "T1", 0, 1, 2, true),
            [11] = new TeTerMod("T2", "T2", 0, 2, 4, false),
            [12] = new TeTerMod("T3", "T3", 0, 4, 8, false),
        };
        Assert.True(db.tCtrTer.Valid(2, 12) == false && db.tCtrTer.Valid(2, 11));
        // T3, key 12, has no row with 2 and is never chosen; with the flag false, 11 is returned.
        Assert.Equal(11, terminals.Find(2, -1, false));
        Assert.Equal(10, terminals.Find(2, 10, true));
        // tCtrTer holds no row for 5, so nothing is found.
        Assert.Equal(-1, terminals.Find(5, -1, true));

        var trips = new TtCutTr { [1] = new TeCutTr(7, 4, "4"), [2] = new TeCutTr(7, 8, "8"), [3] = new TeCutTr(9, 8, "8") };
        Assert.Equal(2, trips.Find(7, -1));     // no current choice: 8 is sought
        Assert.Equal(1, trips.Find(7, 1));
        // The current key 2 has first field 7, not 9, so the entry of 9 with the same 8 replaces
        // it.
        Assert.Equal(3, trips.Find(9, 2));
        Assert.Equal(-1, trips.Find(5, 1));

        var size = new TeCutSiz(7, 160, 3);
        // 160 admits 100 but not 200, and the first field must match.
        Assert.True(size.Valid(7, 100, 250));
        Assert.False(size.Valid(7, 200, 250));
        Assert.False(size.Valid(8, 100, 250));
        Assert.True(new TeCutSiz(7, 0, 3).Valid(7, 200, 250));
        var range = new TtCutRgT { new TeCutRgT(7, TKnobs.KnobType.knAbs, 1) };
        Assert.True(range[0].Valid(7));
        Assert.False(range[0].Valid(8));
    }

    [Fact]
    public void FuseLookupsFollowCurrentPolesVoltageAndBreakingCapacity()
    {
        var bases = new TtFuseBase {
            [1] = new TeFuseBase { name = "B32", In = 32, Vmax = 500, poles = SwtPoles.swtPol1P },
            [2] = new TeFuseBase { name = "B63", In = 63, Vmax = 690, poles = SwtPoles.swtPol3P },
        };
        Assert.Equal(2, bases.Find(SwtPoles.swtPol3P, 20, 400, -1));
        Assert.Equal(-1, bases.Find(SwtPoles.swtPol3P, 80, 400, -1));
        Assert.False(bases[1].IsValid(SwtPoles.swtPol1P, 20, 500));   // Vmax must exceed the voltage

        var disconnector = new TeFuseDisconnector { In = 63, Vmax = 690, poles = SwtPoles.swtPol3P, icc415v = 100, icc500v = 50, icc690v = 20, linkSize1 = "10x38", linkSize2 = "", linkSize3 = "14x51" };
        var disconnectors = new TtFuseDisconnector { [5] = disconnector };
        Assert.Equal(5, disconnectors.Find(SwtPoles.swtPol3P, 40, 400, 80, -1));
        // Only the voltage changed from the call above, from 400 V to 480 V, and that alone makes
        // the entry fail against the capacity of 80, though 480 V is under Vmax and 40 A under 63
        // A.
        Assert.Equal(-1, disconnectors.Find(SwtPoles.swtPol3P, 40, 480, 80, -1));
        // A disconnector, unlike a fuse base, accepts a voltage equal to its Vmax of 690.
        Assert.True(disconnector.IsValid(SwtPoles.swtPol3P, 40, 690, 20));
        Assert.False(disconnector.IsValid(SwtPoles.swtPol3P, 40, 700, 1));
        Assert.Equal(new[] { "10x38", "14x51" }, disconnector.GetLinkSizes());
    }

    [Fact]
    public void MotorCoordinationAndTechnicalSpecifications()
    {
        TMemDB db = TMemDB.Instance;
        db.tSwtMod.Clear();
        db.tSwtMod[30] = new TeSwtMod(1, "GV2", "GV2", "", "", 0, 0, 0, 0, 0, 0, 0, 0, false, 0, 0, false, "", false, "", 0, false, false);
        db.tSwtMod[31] = new TeSwtMod(1, "GV3", "GV3", "", "", 0, 0, 0, 0, 0, 0, 0, 0, false, 0, 0, false, "", false, "", 0, false, false);
        var coordination = new TtEngCoo {
            [1] = new TeEngCoo(0, default, 0, 0, 0, 50, 4, 8, 0, "", "GV3", "", "", 0, 10, 0, 0, 0, 6, 10, 0, 0, false),
            [2] = new TeEngCoo(0, default, 0, 0, 0, 50, 4, 8, 0, "", "LUB", "", "", 0, 10, 0, 0, 0, 6, 10, 0, 0, false),
        };
        // Entry 1 names GV3, found by name as key 31 of tSwtMod; LUB matches no model and key 9 is
        // absent.
        Assert.Equal(31, coordination.GetClassicSwtMod(1));
        Assert.Equal(-1, coordination.GetClassicSwtMod(2));
        Assert.Equal(-1, coordination.GetClassicSwtMod(9));

        db.tTecSpec.Clear();
        var cover = new TeTecSpec { tag = "COPERTINA", name = "Cover" };
        var breaker = new TeTecSpec { tag = "NSX", name = "Breakers" };
        db.tTecSpec.AddRange(new[] { cover, breaker });
        var specs = new List<TeTecSpec>();
        // device is null, so both helpers run as extension methods and, as the result shows, need
        // only the shared tTecSpec table and the tag.
        IHasTecSpec device = null;
        device.AddFrontCover(specs);
        device.AddTechSpecByTag(specs, "NSX");
        // A second NSX call adds no duplicate, and blank or unknown tags add nothing.
        device.AddTechSpecByTag(specs, "NSX");
        device.AddTechSpecByTag(specs, "");
        device.AddTechSpecByTag(specs, "none");
        Assert.Equal(new[] { cover, breaker }, specs);
    }
}
