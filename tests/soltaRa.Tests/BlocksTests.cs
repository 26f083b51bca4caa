namespace soltaRa.Tests;

/// <summary>Blocks that the converter adds to a drawing from the program's blocchi folder, and drawings put together.</summary>
public class BlocksTests : SoltaRaTest
{
    [Fact]
    public void LabelsEachCircuitBlockWithTheActivePowerOfItsCircuit()
    {
        // Q2's first block has no power of its own and its second a power of 0; Q3's block ends at .END PRJD.
        File.WriteAllText(At("plan.elu"), ".PRJD plan\n.ECOL 1\nMARCATURA=Q1\nPOT_ATTIVA=2.2\n.ECOL 2\nMARCATURA=Q2\nCAV_SIGLA=W2\n.ECOL 4\nMARCATURA=Q2\nPOT_ATTIVA=0\n.ECOL 3\nMARCATURA=Q3\nPOT_ATTIVA=5.5\n.END PRJD\n");
        Open("elu.dwg");
        var sheets = new clSheetsManager(App, Utility.getBlocks(App), SheetManagerType.Elu, false, true, 0);

        Assert.True(sheets.inserMissingPotAttiva(At("plan.elu"), Dir));

        // Only IM blocks get one (not XX, though it names Q1), where the circuit block is.
        Assert.Equal(new[] { "50,1550=2.2", "500,1550=5.5" },
            Inserts("BLK_POT_ATTIVA").Select(b => b.InsertionPoint.x + "," + b.InsertionPoint.y + "=" + Attribute(b, "C_P")));
    }

    [Fact]
    public void InsertsTheDimensionsBoxWhereAskedOrAtItsPlace()
    {
        Open("elu.dwg");
        var box = new cleXteemDimBox(App, Dir);

        box.insertAttDimBox(null, "2000", "800", "400");
        box.insertAttDimBox(App.Library.CreatePoint(10, 20), "1", "2", "3");

        Assert.Equal(new[] { "10,20:1x2x3", "292,432:2000x800x400" }, Inserts("ATT_DIM_BOX").Select(b =>
            b.InsertionPoint.x + "," + b.InsertionPoint.y + ":" + Attribute(b, "HEIGHT") + "x" + Attribute(b, "WIDTH") + "x" + Attribute(b, "DEPTH")));
    }

    [Fact]
    public void PutsEachDrawingAndItsNumberedPartsTogetherIntoOne()
    {
        File.Copy(At("bt.dwg"), At("plan.dwg"));
        File.Copy(At("knx.dwg"), At("plan_001.dwg"));
        File.Copy(At("knx.dwg"), At("plan_002.dwg"));
        // A gap ends the parts: _004 is not taken. A drawing without parts makes no union.
        File.Copy(At("bt.dwg"), At("plan_004.dwg"));
        // The template from soltaRa's own blocchi, in the lowercase folder the drawings are in.
        File.Copy(Path.Combine(Bin, "blocchi", "uniontemplate.dwg"), Path.Combine(Dir, "blocchi", "uniontemplate.dwg"));
        var union = new clDwgManager();
        union.addDwg(At("plan.dwg"));
        union.addDwg(At("elu.dwg"));

        union.createDwgsUnion(App, Dir + "\\blocchi");

        Assert.False(File.Exists(At("elu_union.dwg")));
        App.Documents.CloseAll();
        Open("plan_union.dwg");
        Assert.Equal((int)SheetManagerType.EluU, App.ActiveDocument.GetVariable("USERI5"));
        // The drawing at (11, 1960), each part 2250 further right.
        Assert.Equal(new[] { 311.0, 311.0, 761.0, 1211.0, 1661.0, 2111.0 }, Inserts("ATT_TAV").Select(b => b.InsertionPoint.x));
        Assert.Equal(2305.0, Inserts("ATT_TAV")[0].InsertionPoint.y);
        List<SeldeVia.Point> texts = Items().Where(e => e.EntityName == "TEXT").Select(e => new SeldeVia.Text(e).InsertionPoint).ToList();
        Assert.Equal(new[] { 111.0 }, texts.Where(p => p.y == 2460).Select(p => p.x));
        Assert.Equal(new[] { 2361.0, 2811.0, 4611.0, 5061.0 }, texts.Where(p => p.y == 3760).Select(p => p.x));
        Assert.Empty(Directory.GetFiles(Dir, "*__block.dwg"));
    }
}
