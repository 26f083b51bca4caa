/*
 * Checks the converter's standalone helpers against real files under Dir and in the system temp
 * folder. Tests that touch shared state, such as the static logging switch and files in the temp
 * folder, reset or delete what they change, since the other tests run in the same process.
 */
using System.Windows.Forms;

namespace soltaRa.Tests;

/// <summary>The converter's file, log and drawing utilities.</summary>
public class UtilityTests : SoltaRaTest
{
    [Fact]
    public void ChecksFilesCanBeWrittenAndPadsSheetNumbersInPdfNames()
    {
        // IsWritableFile creates the file when it is missing, and returns false when its folder
        // does not exist.
        Assert.True(clUtility.IsWritableFile(At("new.dwg")));
        Assert.True(File.Exists(At("new.dwg")));
        Assert.False(clUtility.IsWritableFile(At("missing\\new.dwg")));

        File.WriteAllText(At("plan_[Q3].pdf"), "new");
        File.WriteAllText(At("plan_[Q03].pdf"), "old");
        File.WriteAllText(At("plan_[Q12].pdf"), "");
        // A one-digit bracketed number is padded to two digits: the padded file takes the new
        // content and the unpadded name is gone.
        Assert.True(Utility.sanitizeFileName(Dir + "\\", "plan_[Q3].pdf"));
        Assert.Equal("new", File.ReadAllText(At("plan_[Q03].pdf")));
        Assert.False(File.Exists(At("plan_[Q3].pdf")));
        // The result is false when there is nothing to pad (Q12) or when the file does not exist
        // (Q4).
        Assert.False(Utility.sanitizeFileName(Dir + "\\", "plan_[Q12].pdf"));
        Assert.False(Utility.sanitizeFileName(Dir + "\\", "plan_[Q4].pdf"));
    }

    [Fact]
    public void ClearsTheCadsTemporaryFilesAndLogsWhenAsked()
    {
        string temp = Path.GetTempPath();
        File.WriteAllText(Path.Combine(temp, "ica5e1d.tmp"), "");
        File.WriteAllText(Path.Combine(temp, "soltara-keep.tmp"), "");
        // Sanitize removes the first file but keeps the second, so not every .tmp file is deleted.
        new clTemporaryFolder().Sanitize();
        Assert.False(File.Exists(Path.Combine(temp, "ica5e1d.tmp")));
        Assert.True(File.Exists(Path.Combine(temp, "soltara-keep.tmp")));
        File.Delete(Path.Combine(temp, "soltara-keep.tmp"));

        string log = Path.Combine(temp, "export", "calvelix.log");
        Directory.CreateDirectory(Path.GetDirectoryName(log));
        // With logging off, even a call with true writes nothing, as the file content checked
        // below shows.
        clUtility.AddLogLine("not written", true);
        try
        {
            clUtility.activatedLogging = true;
            clUtility.AddLogLine("start", true);
            clUtility.AddLogLine("sheets");
        }
        finally
        {
            // The switch is static, so it is reset in finally to keep it from staying on for later
            // tests.
            clUtility.activatedLogging = false;
        }
        Assert.Equal("start\r\nsheets\r\n", File.ReadAllText(log));
        File.Delete(log);
    }

    [Fact]
    public void KeepsTheDocumentTypeInTheDrawingAndFindsBlocksOutsideTheCadFolder()
    {
        Open("bt.dwg");
        Assert.Equal(SheetManagerType.Bt, Utility.getDocumentType(App));
        // The type is still there after closing with true and reopening, so it is stored in the
        // drawing itself.
        Utility.saveDocumentType(App, SheetManagerType.Hvacs);
        App.ActiveDocument.Close(true);
        Open("bt.dwg");
        Assert.Equal(SheetManagerType.Hvacs, Utility.getDocumentType(App));

        // Paths from both the Bin and the CAD folders map to the suite's blocchi folder,
        // lowercased.
        Assert.Equal(@"c:\suite\blocchi\att_tav.dwg", clUtility.Conver_BlocchiToCAD(@"C:\Suite\Bin\Blocchi\ATT_TAV.dwg"));
        Assert.Equal(@"c:\suite\blocchi\att_tav.dwg", clUtility.Conver_BlocchiToCAD(@"C:\Suite\CAD\Blocchi\ATT_TAV.dwg"));
    }

    [Fact]
    public void AsksWhereToSaveThePdfProposingItsName()
    {
        Button Button(Form dialog, string text) => dialog.Controls.OfType<Button>().Single(b => b.Text == text);
        string saved = null, cancelled = null;

        // The answer clicks the dialog's own button: Save returns the proposed name in Dir, and
        // Cancel returns an empty string.
        WithDialogs(() => saved = Utility.GetPDFFileName(Dir, "Drawings.pdf"), dialog => Button(dialog, "Save").PerformClick());
        WithDialogs(() => cancelled = Utility.GetPDFFileName(Dir, "Drawings.pdf"), dialog => Button(dialog, "Cancel").PerformClick());

        Assert.Equal(Path.Combine(Dir, "Drawings.pdf"), saved);
        Assert.Equal("", cancelled);
    }
}
