using SeldeVia;

// SeldeVia works on one shared drawing database (odaOBJ.Instance), so tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SeldeVia.Tests;

/// <summary>
/// Each test gets an Application and a folder of small drawings in the drawing stand-in's text format.
/// </summary>
public abstract class DrawingTest : IDisposable
{
    protected const string Sheet = """
        DRAWING AC1015
        VAR USERI5 3
        LAYER 0 CURRENT
        LAYER CARTIGLIO COLOR 5
        LAYER TESTI FROZEN
        LAYER UNUSED
        BLOCK ATT_TAV
          LINE CARTIGLIO 0 0 0 400 0 0
          ATTDEF CARTIGLIO 10 10 0 5 NUMFOG "Sheet number" 0
        END
        BLOCK FRAME
          LINE CARTIGLIO 0 0 0 100 0 0
        END
        INSERT CARTIGLIO ATT_TAV 0 0 0
          ATTRIB CARTIGLIO 10 10 0 5 NUMFOG 1
        TEXT 0 50 50 0 2.5 "Sheet one"
        TEXT TESTI 60 60 0 2.5 Hidden
        LINE 0 500 500 0 600 600 0
        INSERT 0 FRAME 700 700 0
        """;

    /// <summary>A block drawing: model space holds the symbol and its attribute definitions.</summary>
    protected const string Motor = """
        DRAWING AC1015
        LINE SIMBOLI 0 0 0 10 10 0
        ATTDEF SIMBOLI 0 -5 0 2.5 SIGLA Tag M1
        ATTDEF SIMBOLI 0 -10 0 2.5 KW Power 0 INVISIBLE
        ATTDEF SIMBOLI 0 -15 0 2.5 MAKER Maker ACME CONSTANT
        """;

    protected readonly string Dir = Path.Combine(Path.GetTempPath(), "seldevia-" + Guid.NewGuid().ToString("N"));
    protected readonly Application App = new Application();

    protected DrawingTest()
    {
        Directory.CreateDirectory(Dir);
    }

    protected string WriteFile(string name, string text)
    {
        string path = Path.Combine(Dir, name);
        File.WriteAllText(path, text);
        return path;
    }

    protected Document OpenSheet() => App.Documents.Open(WriteFile("sheet.dwg", Sheet));

    protected BlockInsert InsertMotor(Document doc, double x, double y) =>
        doc.ModelSpace.InsertBlock(P(x, y), WriteFile("MOTOR.dwg", Motor), 1, 1, 1, 0);

    protected Point P(double x, double y) => App.Library.CreatePoint(x, y);

    /// <summary>Model space as 007 walks it: items 1 to Count.</summary>
    protected static List<Entity> Items(Document doc) =>
        Enumerable.Range(1, doc.ModelSpace.Count).Select(i => doc.ModelSpace.Item(i)).ToList();

    protected static List<BlockInsert> Inserts(Document doc, string name) =>
        Items(doc).Where(e => e.EntityName == "INSERT").Select(e => new BlockInsert(e)).Where(b => b.Name == name).ToList();

    public void Dispose()
    {
        App.Quit();
        Directory.Delete(Dir, true);
    }
}
