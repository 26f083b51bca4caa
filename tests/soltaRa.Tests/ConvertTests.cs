/*
 * Tests the drawing-to-PDF path as the converter's "PDF from DWG" runs it. Chosen builds a list
 * with every name selected and gives it to clDataFileList, and each conversion test then passes
 * both to Utility.convertDwgToPDF together with a clPdf whose working folder is tmp. Each
 * conversion runs inside WithDialogs, so an empty caption list shows that no modal dialog opened.
 * The last test drives FormDWGtoPDF's list and buttons directly.
 */
using System.Windows.Forms;

namespace soltaRa.Tests;

/// <summary>Drawings into PDFs, as the converter's "PDF from DWG" does it.</summary>
public class ConvertTests : SoltaRaTest
{
    /// <summary>The converter's list of drawings (file names), all chosen, typed by clDataFileList.</summary>
    private (List<string>, clDataFileList) Chosen(params string[] names)
    {
        // MultiExtended lets every SetSelected call add to the selection; in the default One mode
        // each call would replace the previous selection.
        var list = new ListBox { SelectionMode = SelectionMode.MultiExtended };
        list.Items.AddRange(names);
        for (int i = 0; i < names.Length; i++)
            list.SetSelected(i, true);
        var files = new clDataFileList();
        files.setDataFileList(list, Dir, App);
        return (names.Select(At).ToList(), files);
    }

    [Fact]
    public void TurnsEachDrawingIntoItsPdfInTheChosenLanguage()
    {
        File.Move(At("bt.dwg"), At("plan.dwg"));
        var (drawings, files) = Chosen("plan.dwg", "knx.dwg");
        // The list holds knx.dwg but is asked for KNX.dwg, so this lookup ignores case.
        Assert.Equal(SheetManagerType.Knx, files.getTypeByFileName(At("KNX.dwg")));
        Directory.CreateDirectory(At("out"));
        var pdf = new clPdf(At("tmp"), Path.Combine(Bin, "converter.exe"));

        // With 1 as the last argument the pages carry the English text (Diagram A) and not the
        // Italian one, as the assertions below check.
        List<string> dialogs = WithDialogs(() =>
            Utility.convertDwgToPDF(null, pdf, Dir, At("out"), false, true, false, SetWindowToPlot(null), drawings, files, 1));

        Assert.Empty(dialogs);
        // No form of any kind is left open after the conversion.
        Assert.Empty(Application.OpenForms.Cast<Form>());
        // Every sheet with anything in it, its title block too, is a page; English is shown.
        List<string[]> plan = Pages(Path.Combine(Dir, "out", "plan.pdf"));
        Assert.Equal(6, plan.Count);
        Assert.Contains("Diagram A", plan[1]);
        Assert.DoesNotContain("Schema A", plan[1]);
        Assert.Equal(8, Pages(Path.Combine(Dir, "out", "knx.pdf")).Count);
        // No page file is left in tmp\pdf once the drawings' PDFs are written.
        Assert.Empty(Directory.GetFiles(At("tmp\\pdf")));
    }

    [Fact]
    public void InOnePdfOnlyTheFirstKnxDrawingKeepsItsLegendAndNoneItsLastFiveSheets()
    {
        File.Copy(At("knx.dwg"), At("knx2.dwg"));
        var (drawings, files) = Chosen("knx.dwg", "knx2.dwg");
        var pdf = new clPdf(At("tmp"), Path.Combine(Bin, "converter.exe"));

        // With these flags the pages stay in clPdf, and createPDF then merges them into all.pdf.
        List<string> dialogs = WithDialogs(() =>
            Utility.convertDwgToPDF(null, pdf, Dir, At("out"), true, false, false, SetWindowToPlot(null), drawings, files, 0));
        pdf.createPDF(At("all.pdf"));

        Assert.Empty(dialogs);
        // Each page holds one text: the first drawing gives cover, legend and sheet 1, and the
        // second gives cover and sheet 1 but no legend.
        Assert.Equal(new[] { "Knx cover", "Knx legend", "Knx 1", "Knx cover", "Knx 1" }, Pages(At("all.pdf")).Select(p => p.Single()));
    }

    [Fact]
    public void ListsAFoldersDrawingsAndHandsBackTheChosenOnesInTheOrderSet()
    {
        File.WriteAllText(At("notes.txt"), "");
        var form = new FormDWGtoPDF(Dir, true, true);
        form.Show();
        ListBox list = (ListBox)form.Controls.Find("listDwgFiles", true).Single();
        Button Button(string name) => (Button)form.Controls.Find(name, true).Single();

        Assert.Equal("Make PDF", form.Text);
        // Only the set of names is checked, sorted, and notes.txt is not listed.
        Assert.Equal(new[] { "bt.dwg", "elu.dwg", "knx.dwg" }, list.Items.Cast<string>().Select(Path.GetFileName).OrderBy(n => n));
        List<string> order = list.Items.Cast<string>().ToList();
        // With only the third item selected, Up swaps it with the one above, and the selection
        // follows it to index 1.
        list.SetSelected(2, true);
        Button("buttonUp").PerformClick();
        Assert.Equal(new[] { order[0], order[2], order[1] }, list.Items.Cast<string>());
        Assert.Equal(1, list.SelectedIndex);
        // The first Down restores the order; the second, already at the last place, changes
        // nothing, as the next assertion shows.
        Button("buttonDown").PerformClick();
        Button("buttonDown").PerformClick();
        Assert.Equal(order, list.Items.Cast<string>());
        // With more than one chosen, nothing moves: a message says to choose one.
        list.SetSelected(0, true);
        Assert.Single(WithDialogs(() => Button("buttonUp").PerformClick()));
        Assert.Equal(order, list.Items.Cast<string>());

        Button("buttonPDF").PerformClick();
        // dwgsList keeps the chosen items in list order, and the click also disposes the form.
        Assert.Equal(new[] { order[0], order[2] }, form.dwgsList);
        Assert.True(form.IsDisposed);
    }
}
