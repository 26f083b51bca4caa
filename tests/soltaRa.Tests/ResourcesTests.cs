/*
 * Tests where the converter's strings come from: the language file under Locale, or one column of
 * a workbook named by Translator.ini. clUtility keeps its resource manager in a static, so the
 * workbook test rebuilds it from Dir with UseResources and then restores it from Bin in finally.
 * Reading the workbook also sets clResourcesManager's static XlsxFile, which finally clears.
 * WriteWorkbook builds the small .xlsx package that test needs.
 */
using System.IO.Compression;
using System.Reflection;
using System.Xml.Linq;

namespace soltaRa.Tests;

/// <summary>The converter's strings and drawing languages: Locale\en.dat, or a workbook named by Translator.ini.</summary>
public class ResourcesTests : SoltaRaTest
{
    [Fact]
    public void ReadsStringsAndTheDrawingLanguagesFromTheLanguageFile()
    {
        Assert.Equal("Cover", Utility.GetResourceString("Cover"));
        Assert.Equal("Error in file 'plan.dwg", Utility.GetResourceString("ErrorInFile", "plan.dwg"));
        // The array fills the placeholders by index, so the stored text can put MOTOR before the
        // file name.
        Assert.Equal("Block MOTOR is not in plan.dwg.", Utility.GetResourceString("MissingBlockIn", new[] { "plan.dwg", "MOTOR" }));
        // No product of the suite is installed beside the program: Italian, read from en.dat,
        // since there is no it.dat; a missing string shows its name.
        Assert.Equal("it-IT", Utility.GetResourceCurrentLanguage());
        // A missing key comes back as ?[key_language]? instead of throwing.
        Assert.Equal("?[NoSuchString_it-IT]?", Utility.GetResourceString("NoSuchString"));
        // Both lists keep the same order, so index 0 is Italian with LINGUA_IT and index 1 is
        // English with LINGUA_EN; setLanguage takes that index.
        Assert.Equal(new[] { "Italian", "English" }, Utility.GetDwgLanguages());
        Assert.Equal(new[] { "LINGUA_IT", "LINGUA_EN" }, Utility.GetDwgLanguageLayers());
    }

    [Fact]
    public void ShowsTheChosenLanguagesLayerAndFreezesTheOthers()
    {
        SeldeVia.Document doc = Open("bt.dwg");
        doc.Layers.Item("LINGUA_EN").LayerOn = false;

        clUtility.setLanguage(doc, 1);
        Assert.Equal((true, false), (doc.Layers.Item("LINGUA_IT").Freeze, doc.Layers.Item("LINGUA_EN").Freeze));
        doc.SaveAs(At("en.dwg"));
        Assert.Contains("LAYER LINGUA_EN", File.ReadAllLines(Path.Combine(Dir, "en.dwg")));
        // Going back to 0 swaps both freezes, so each call sets both layers and not only the
        // chosen one.
        clUtility.setLanguage(doc, 0);
        Assert.Equal((false, true), (doc.Layers.Item("LINGUA_IT").Freeze, doc.Layers.Item("LINGUA_EN").Freeze));
    }

    [Fact]
    public void TakesTheStringsOfAWorkbooksLanguageColumnAndWritesThemAsResxData()
    {
        // Columns: key, Italian, English, the default text, a note; the header row is skipped.
        string book = Path.Combine(Dir, "strings.xlsx");
        WriteWorkbook(book, new[] { "Other", "DwgExport" }, new[]
        {
            new[] { new[] { "Key", "Notes" }, new[] { "Other", "x" } },
            new[] { new[] { "Key", "it", "en", "default", "note" }, new[] { "Cover", "Copertina", "Cover & index", "Cover", "" },
                    new[] { "Legend", "Legenda", "", "Legend key", "" }, new[] { "ErrorInFile", "", "Error in {0}", "", "" } }
        });
        // Column C is en. An empty cell there falls back to the default column (Legend), and
        // ErrorInFile keeps the placeholder of its English text.
        File.WriteAllText(Path.Combine(Dir, "Translator.ini"), "[Translator]\nXLSXFILE=" + book + "\nLANGUAGECOLUMN=C\n");
        // This is a handle on the static XlsxFile, so that finally can clear it after the workbook
        // has been read.
        FieldInfo workbook = typeof(clUtility).Assembly.GetType("soltaRa.clResourcesManager").GetField("XlsxFile");
        try
        {
            // Built from Dir, the manager finds Translator.ini there instead of Bin's Locale
            // folder.
            UseResources(Dir);

            Assert.Equal("Cover & index", Utility.GetResourceString("Cover"));
            Assert.Equal("Legend key", Utility.GetResourceString("Legend"));
            Assert.Equal("Error in plan.dwg", Utility.GetResourceString("ErrorInFile", "plan.dwg"));
            Assert.Equal("Other", Utility.GetResourceString("Other"));
            Assert.Equal(book, Utility.GetXlsxPath());

            Assert.Single(WithDialogs(() => new clDevUtilities().ConvertXlsxToParialResx()));
            // Values come from the language column as they stand and are XML-escaped. Legend stays
            // empty here, unlike the fallback used by GetResourceString, and the key from the
            // other sheet is not written.
            Assert.Equal("  <data name=\"Cover\" xml:space=\"preserve\">\r\n    <value>Cover &amp; index</value>\r\n  </data>\r\n"
                + "  <data name=\"Legend\" xml:space=\"preserve\">\r\n    <value></value>\r\n  </data>\r\n"
                + "  <data name=\"ErrorInFile\" xml:space=\"preserve\">\r\n    <value>Error in {0}</value>\r\n  </data>\r\n", File.ReadAllText(book + ".resxP"));
        }
        finally
        {
            // The static is cleared first, then the manager is rebuilt from Bin, so later tests
            // get the Locale strings again.
            workbook.SetValue(null, null);
            UseResources(Bin);
        }
    }

    [Fact]
    public void TurnsADottedDataFileIntoXml()
    {
        File.WriteAllText(At("plan.txt"), ".PRJD Plan <A>\nNAME=Q1 & Q2\n  .ECOL\nPOT=\"5\"\nno value here\n.END ECOL\n.END PRJD\n");

        new clDevUtilities().ConvertSchneiderFileToXML(At("plan.txt"), At("plan.xml"));

        XElement project = XDocument.Load(At("plan.xml")).Root;
        // Element names are lowercased, and the text after the tag becomes the description; & and
        // < come back as written because XDocument decodes them.
        Assert.Equal(("prjd", "Plan <A>", "Q1 & Q2"), (project.Name.LocalName, (string)project.Attribute("description"), (string)project.Attribute("NAME")));
        XElement circuit = Assert.Single(project.Elements());
        // The indented .ECOL line with nothing after the tag gets an empty description, and POT
        // keeps its quotes as part of the value.
        Assert.Equal(("ecol", "", "\"5\""), (circuit.Name.LocalName, (string)circuit.Attribute("description"), (string)circuit.Attribute("POT")));
    }

    /// <summary>A plain .xlsx: the given sheets, rows of inline strings.</summary>
    private static void WriteWorkbook(string path, string[] sheets, string[][][] rows)
    {
        XNamespace main = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
        XNamespace rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
        XNamespace package = "http://schemas.openxmlformats.org/package/2006/relationships";
        using ZipArchive zip = ZipFile.Open(path, ZipArchiveMode.Create);
        // Each entry's stream is disposed before the next entry is created, because a ZipArchive
        // in Create mode allows only one open entry.
        void Part(string name, XElement root)
        {
            using Stream stream = zip.CreateEntry(name).Open();
            root.Save(stream);
        }
        // Each sheet is listed by name and linked through relationship id r0, r1 and so on to its
        // worksheet part.
        Part("xl/workbook.xml", new XElement(main + "workbook", new XElement(main + "sheets",
            sheets.Select((s, i) => new XElement(main + "sheet", new XAttribute("name", s), new XAttribute("sheetId", i + 1), new XAttribute(rel + "id", "r" + i))))));
        Part("xl/_rels/workbook.xml.rels", new XElement(package + "Relationships", sheets.Select((s, i) => new XElement(package + "Relationship",
            new XAttribute("Id", "r" + i), new XAttribute("Type", rel + "worksheet"), new XAttribute("Target", "worksheets/sheet" + i + ".xml")))));
        // Cell references are built from 'A' + c, so a row can hold at most 26 columns.
        for (int i = 0; i < sheets.Length; i++)
            Part("xl/worksheets/sheet" + i + ".xml", new XElement(main + "worksheet", new XElement(main + "sheetData",
                rows[i].Select((row, r) => new XElement(main + "row", new XAttribute("r", r + 1), row.Select((cell, c) => new XElement(main + "c",
                    new XAttribute("r", (char)('A' + c) + (r + 1).ToString()), new XAttribute("t", "inlineStr"), new XElement(main + "is", new XElement(main + "t", cell)))))))));
    }
}
