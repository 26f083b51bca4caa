/*
 * Drives a Document through the shared fixture: inserting a block file with attributes, plotting a
 * window to PDF, system variables, save versions, purging, and which document is active. Most
 * tests change a drawing, then save or close it and reopen the same path, so the assertions read
 * what reached disk. The Visual Basic runtime is used to call the same API late bound, by member
 * name.
 */
using Microsoft.VisualBasic.CompilerServices;

namespace SeldeVia.Tests;

public class DocumentTests : DrawingTest
{
    /// <summary>
    /// Only the numeric values matter here: Elu is stored as 7 in USERI5 and is cast back after
    /// reopening.
    /// </summary>
    private enum SheetType
    {
        Null = 0,
        Elu = 7
    }

    [Fact]
    public void InsertsABlockFileWithItsAttributesAndFindsThemAfterReopening()
    {
        Document doc = OpenSheet();
        BlockInsert motor = InsertMotor(doc, 200, 100);

        Assert.Equal("MOTOR", motor.Name);
        Assert.True(motor.HasAttributes);
        Attributes attributes = motor.GetAttributes();
        // The constant attribute stays in the block definition.
        Assert.Equal(2, attributes.Count);
        // Attributes are one-based and follow the order of the ATTDEF lines, and Items(i) and the
        // indexer reach the same list: 1 is SIGLA and 2 is KW.
        Assert.Equal("SIGLA", attributes.Items(1).TagString);
        Assert.Equal("KW", attributes[2].TagString);
        Assert.Equal("M1", attributes.Items(1).TextString);
        attributes.Items(1).TextString = "M7";
        attributes.Items(1).Update();
        Point min = null, max = null;
        attributes.Items(1).GetBoundingBox(ref min, ref max);
        // SIGLA sits at (0, -5) in the block, so when it is inserted at (200, 100) with unit scale
        // its box starts at (200, 95).
        Assert.Equal((200.0, 95.0), (min.x, min.y));

        string saved = Path.Combine(Dir, "out.dwg");
        doc.SaveAs(saved);
        App.Documents.CloseAll(false);
        Document again = App.Documents.Open(saved);

        BlockInsert found = Assert.Single(Inserts(again, "MOTOR"));
        Assert.Equal((200.0, 100.0), (found.InsertionPoint.x, found.InsertionPoint.y));
        Assert.Equal("M7", found.GetAttributes().Items(1).TextString);
        // KW was never set, so it keeps its default of 0.
        Assert.Equal("0", found.GetAttributes().Items(2).TextString);
    }

    [Fact]
    public void ABlockFileIsReadOnceSoLaterInsertsKeepTheFirstDefinition()
    {
        Document doc = OpenSheet();
        InsertMotor(doc, 0, 0);
        WriteFile("MOTOR.dwg", Motor.Replace("Tag M1", "Tag M9"));
        BlockInsert second = doc.ModelSpace.InsertBlock(P(50, 0), Path.Combine(Dir, "MOTOR.dwg"));

        // The file on disk now defaults SIGLA to M9. The insert reuses the MOTOR definition loaded
        // by the first insert, though, so it still gets M1. ExistName matches "motor" regardless
        // of case.
        Assert.Equal("M1", second.GetAttributes().Items(1).TextString);
        Assert.True(doc.Blocks.ExistName("motor"));
        Assert.False(doc.Blocks.ExistName("PUMP"));
    }

    [Fact]
    public void VisualBasicReachesAttributesAndLayoutsLateBound()
    {
        Document doc = OpenSheet();
        object block = InsertMotor(doc, 200, 100);

        // Blocco.GetAttributes(i).TextString = valore, as 004 writes it on an Object.
        object attribute = NewLateBinding.LateGet(block, null, "GetAttributes", new object[] { 1 }, null, null, null);
        NewLateBinding.LateSet(attribute, null, "TextString", new object[] { "M3" }, null, null);
        // icadApp.ActiveDocument.Layouts("Model").SetWindowToPlot(p1, p2)
        object layout = NewLateBinding.LateGet(NewLateBinding.LateGet(App, null, "ActiveDocument", new object[0], null, null, null),
            null, "Layouts", new object[] { "Model" }, null, null, null);
        // The window holds the attribute at (200, 95) but not the "Sheet one" text at (50, 50). An
        // empty plot style name is accepted.
        NewLateBinding.LateCall(layout, null, "SetWindowToPlot", new object[] { P(190, 90), P(260, 120) }, null, null, null, true);
        string pdf = Path.Combine(Dir, "late.pdf");
        doc.ExportPDF(pdf, "");

        Assert.Equal("M3", ((BlockInsert)block).GetAttributes().Items(1).TextString);
        Assert.Contains("(M3) Tj", File.ReadAllText(pdf));
        Assert.DoesNotContain("(Sheet one)", File.ReadAllText(pdf));
    }

    [Fact]
    public void PlotsTheWindowSetForTheModelLayoutToPdf()
    {
        Document doc = OpenSheet();
        InsertMotor(doc, 200, 100);
        // The corners come upper right first. The window still spans 0 to 100 on both axes, so it
        // takes in the text at (50, 50) and the sheet number at (10, 10) but not M1 at (200, 95).
        doc.Layouts("Model").SetWindowToPlot(P(100, 100), P(0, 0));
        string mono = Path.Combine(Dir, "mono.pdf"), thawed = Path.Combine(Dir, "thawed.pdf");
        doc.ExportPDF(mono, "Monochrome.ctb");
        doc.Layers.Item("TESTI").Freeze = false;
        // Thawing TESTI is the only change between the two exports, so "Hidden" showing up only in
        // the second file ties its absence to the frozen layer.
        doc.ExportPDF(thawed, "Monochrome.ctb");

        string page = File.ReadAllText(mono);
        Assert.StartsWith("%PDF-1.4", page);
        Assert.EndsWith("%%EOF\n", page);
        Assert.Contains("(Sheet one) Tj", page);
        Assert.Contains("(1) Tj", page);
        // Outside the window, on a frozen layer, or invisible: not shown.
        Assert.DoesNotContain("(M1)", page);
        Assert.DoesNotContain("(Hidden)", page);
        Assert.Contains("(Hidden) Tj", File.ReadAllText(thawed));
    }

    [Fact]
    public void SystemVariablesAreKeptInTheDrawing()
    {
        Document doc = OpenSheet();
        Assert.Equal(3, doc.GetVariable("USERI5"));
        doc.SetVariable("USERI5", Convert.ToInt32(SheetType.Elu));
        doc.SetVariable("INSUNITS", 0);
        // Close(true) writes the changes back to sheet.dwg, which is reopened below.
        doc.Close(true);

        Document again = App.Documents.Open(Path.Combine(Dir, "sheet.dwg"));
        Assert.Equal(SheetType.Elu, (SheetType)again.GetVariable("USERI5"));
        Assert.Equal(0, again.GetVariable("INSUNITS"));
    }

    [Fact]
    public void SavesInTheVersionAskedOrTheLatestAndCloseKeepsTheVersionRead()
    {
        Document doc = OpenSheet();
        // The first header line shows the format: AC1014 for the R14 value, and AC1032 below when
        // no version is given, even though the sheet was read as AC1015.
        doc.SaveAs(Path.Combine(Dir, "vicVersionR14.dwg"), FileVersions.vicVersionR14);
        Assert.Equal("DRAWING AC1014", File.ReadLines(Path.Combine(Dir, "vicVersionR14.dwg")).First());
        doc.SaveAs(Path.Combine(Dir, "default.dwg"));
        Assert.Equal("DRAWING AC1032", File.ReadLines(Path.Combine(Dir, "default.dwg")).First());

        Document r14 = App.Documents.Open(Path.Combine(Dir, "vicVersionR14.dwg"));
        // Saving on close keeps the version the file was read with instead of switching to the
        // default.
        r14.Close(true);
        Assert.Equal("DRAWING AC1014", File.ReadLines(Path.Combine(Dir, "vicVersionR14.dwg")).First());
    }

    [Fact]
    public void PurgeAllErasesUnusedBlocksAndLayersDownTheNesting()
    {
        // The raw string opens with an empty line so that LAYER ONLYORPHAN starts its own line
        // when appended to Sheet, which ends without a newline.
        string sheet = Sheet + """

            LAYER ONLYORPHAN
            BLOCK ORPHAN
              INSERT 0 NESTED 0 0 0
            END
            BLOCK NESTED
              LINE ONLYORPHAN 0 0 0 1 1 0
            END
            """;
        Document doc = App.Documents.Open(WriteFile("purge.dwg", sheet));
        // ORPHAN is never inserted, so it goes. NESTED is used only inside ORPHAN, so it goes too,
        // and then layer ONLYORPHAN loses its only user. UNUSED is purged as well, while ATT_TAV
        // and FRAME stay because model space inserts them.
        doc.PurgeAll();

        Assert.False(doc.Blocks.ExistName("ORPHAN"));
        Assert.False(doc.Blocks.ExistName("NESTED"));
        Assert.True(doc.Blocks.ExistName("ATT_TAV"));
        Assert.True(doc.Blocks.ExistName("FRAME"));
        Assert.Equal(new List<string> { "0", "CARTIGLIO", "TESTI" }, doc.Layers.GetList());
    }

    [Fact]
    public void OpenMakesTheDocumentActiveAndClosingFallsBackToTheOneBeforeOrAnEmptyDrawing()
    {
        Document first = OpenSheet();
        Document second = App.Documents.Open(WriteFile("motor.dwg", Motor));

        Assert.Same(second, App.ActiveDocument);
        Assert.Equal(new List<string> { "0", "SIMBOLI" }, App.ActiveDocument.Layers.GetList());
        second.Close(false);
        Assert.Same(first, App.ActiveDocument);
        Assert.Equal(4, first.Layers.Count);
        // After Quit, ActiveDocument is an empty drawing with only layer 0.
        App.Quit();
        Assert.Equal(new List<string> { "0" }, App.ActiveDocument.Layers.GetList());
        Assert.Equal(0, App.ActiveDocument.ModelSpace.Count);
        Assert.Throws<Teigha.Runtime.Exception>(() => App.Documents.Open(Path.Combine(Dir, "missing.dwg")));
    }
}
