/*
 * Tests clSheetsManager on the sample drawings. The constructor works on the open drawing with the
 * blocks from Utility.getBlocks and stores the document type in USERI5. After that,
 * eraseEmptySheets, compactSheets and numberingSheets each change the model space.
 * plotSheets_Callback writes pages into clPdf's tmp\pdf folder through the plot-window callback.
 * The results are read back from the ATT_TAV title blocks, sorted by x.
 */
namespace soltaRa.Tests;

/// <summary>The sheets of a converted drawing, as the converter lays them out, numbers and plots them.</summary>
public class SheetsTests : SoltaRaTest
{
    /// <summary>
    /// By default the drawing is neither a part nor followed by another drawing, so the last sheet
    /// gets no next number.
    /// </summary>
    private clSheetsManager Sheets(SheetManagerType type, bool isSubDrawing = false, bool isLastDrawing = true) =>
        new clSheetsManager(App, Utility.getBlocks(App), type, isSubDrawing, isLastDrawing, 0);

    /// <summary>
    /// Each title block is shown as number/next number, from left to right.
    /// </summary>
    private string[] Numbers() => Inserts("ATT_TAV").Select(b => Attribute(b, "NUMFOG") + "/" + Attribute(b, "NUMFOGSEG")).ToArray();

    [Fact]
    public void ErasesEmptySheetsMovesTheRestUpAndNumbersThem()
    {
        Open("bt.dwg");
        // USERI5 is cleared first, so the next assertion shows that the constructor writes the
        // type.
        App.ActiveDocument.SetVariable("USERI5", 0);
        clSheetsManager sheets = Sheets(SheetManagerType.Bt);
        Assert.Equal((int)SheetManagerType.Bt, App.ActiveDocument.GetVariable("USERI5"));

        // Empty sheets are erased before compacting, and numbering comes last so that it sees the
        // final layout.
        sheets.eraseEmptySheets();
        sheets.compactSheets();
        Assert.True(sheets.numberingSheets(1));

        // The third circuit sheet moved into the empty second one; the empty sheets' title blocks
        // are gone, and the last sheet of the last drawing has no next one.
        Assert.Equal(new[] { 300.0, 300.0, 750.0 }, Inserts("ATT_TAV").Select(b => b.InsertionPoint.x));
        // Each sheet's next number is the following sheet's number; the last sheet of the last
        // drawing shows --.
        Assert.Equal(new[] { "1/2", "2/3", "3/--" }, Numbers());
        Assert.Equal(3, sheets.lastSheetNumber);
        SeldeVia.SelectionSet moved = App.ActiveDocument.SelectionSets.Add("moved");
        // Finding a text inside this window shows that the sheet's content moved along with its
        // title block.
        moved.Select(SeldeVia.SelectionSetType.vicSelectionSetInsideWindow, App.Library.CreatePoint(500, 140), App.Library.CreatePoint(700, 170));
        Assert.Equal("TEXT", moved.Item(1).EntityName);
    }

    [Fact]
    public void ASubDrawingLosesItsHeaderSheetsAndElusFirstSheetIsOneA()
    {
        Open("elu.dwg");
        // An Elu part that is not the last drawing is stored as EluN.
        clSheetsManager sheets = Sheets(SheetManagerType.Elu, isSubDrawing: true, isLastDrawing: false);
        // A part of a single-line diagram is kept as such.
        Assert.Equal((int)SheetManagerType.EluN, App.ActiveDocument.GetVariable("USERI5"));

        sheets.eraseEmptySheets();
        // Starting at 2, the first kept sheet is numbered 1a. Elu leaves the next number empty
        // even though more drawings follow.
        sheets.numberingSheets(2);

        // Cover and legend are gone: the texts left are the two circuit sheets'.
        Assert.Equal(new[] { 1600.0, 1600.0 }, Items().Where(e => e.EntityName == "TEXT").Select(e => new SeldeVia.Text(e).InsertionPoint.y));
        Assert.Equal(new[] { "1a/", "2/" }, Numbers());
        Assert.Equal(2, sheets.lastSheetNumber);
    }

    [Fact]
    public void NumbersGoOnIntoTheNextDrawingAndAnUnknownTypeIsRefused()
    {
        Open("bt.dwg");
        clSheetsManager sheets = Sheets(SheetManagerType.Bt, isLastDrawing: false);
        sheets.eraseEmptySheets();
        sheets.numberingSheets(5);
        // Because this is not the last drawing, the final sheet points on to 8, where the next
        // drawing's numbers would start.
        Assert.Equal(new[] { "5/6", "6/7", "7/8" }, Numbers());

        // The constructor refuses Roo with a plain Exception.
        var refused = Assert.Throws<Exception>(() => Sheets(SheetManagerType.Roo));
        Assert.Equal("Unsupported file format.", refused.Message);
    }

    [Fact]
    public void PlotsEachSheetToAPageInItsWindowAndMergesThePages()
    {
        Open("bt.dwg");
        string temp = Path.Combine(Dir, "tmp");
        var pdf = new clPdf(temp, Path.Combine(Bin, "converter.exe"));
        var windows = new List<double[]>();

        // The recording callback keeps each window it sets as x1, y1, x2, y2.
        Sheets(SheetManagerType.Bt).plotSheets_Callback(pdf, true, SetWindowToPlot(windows));

        // One page for each sheet that holds anything, in the sheet's plot area.
        Assert.Equal(new[] { "0001.pdf", "0002.pdf", "0003.pdf" }, Directory.GetFiles(Path.Combine(temp, "pdf")).Select(Path.GetFileName).OrderBy(n => n));
        Assert.Equal(new[] { new[] { 11, 343, 431, 640.0 }, new[] { 11, 13, 431, 310.0 }, new[] { 911, 13, 1331, 310.0 } }, windows);
        Assert.Equal(new[] { "0", "0", "Front page" }, Pages(Path.Combine(temp, "pdf", "0001.pdf")).Single().OrderBy(t => t));
        Assert.Contains("Circuit C", Pages(Path.Combine(temp, "pdf", "0003.pdf")).Single());

        string merged = Path.Combine(Dir, "plan.pdf");
        // The page files are merged into one file, each page keeping only its own sheet's text.
        pdf.createPDF(At("plan.pdf"));
        List<string[]> pages = Pages(merged);
        Assert.Equal(3, pages.Count);
        Assert.Contains("Front page", pages[0]);
        Assert.Contains("Circuit A", pages[1]);
        Assert.DoesNotContain("Circuit C", pages[1]);

        pdf.emptyTemporaryFolder();
        Assert.Empty(Directory.GetFiles(Path.Combine(temp, "pdf")));
    }

    [Fact]
    public void ADrawingWithoutSheetsIsPlottedWholeAndNothingIsMergedBeforeAPage()
    {
        Open("bt.dwg");
        string temp = Path.Combine(Dir, "tmp");
        var pdf = new clPdf(temp, Path.Combine(Bin, "converter.exe"));
        // Before any page exists, createPDF writes nothing.
        pdf.createPDF(At("none.pdf"));
        Assert.False(File.Exists(At("none.pdf")));

        var windows = new List<double[]>();
        // For BtAlt with false, no window is set and the whole drawing goes to one page, so texts
        // from different sheets share it.
        Sheets(SheetManagerType.BtAlt).plotSheets_Callback(pdf, false, SetWindowToPlot(windows));

        Assert.Empty(windows);
        string page = Path.Combine(temp, "pdf", "0001.pdf");
        Assert.Equal(new[] { page }, Directory.GetFiles(Path.Combine(temp, "pdf")));
        Assert.Contains("Circuit C", Pages(page).Single());
        Assert.Contains("Front page", Pages(page).Single());
    }
}
