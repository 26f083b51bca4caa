using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;

// soltaRa and SeldeVia keep their state in statics (the resources, the one drawing database), so
// tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace soltaRa.Tests;

/// <summary>
/// Each test gets an Application and its own copy of the drawings under tests/soltaRa.Tests/Drawings,
/// in a folder whose path is lowercase: soltaRa lowercases the paths of the block drawings it
/// inserts (clUtility.Conver_BlocchiToCAD), which Windows finds whatever their case.
/// </summary>
public abstract class SoltaRaTest : IDisposable
{
    protected static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
    protected readonly string Dir = Path.Combine(Path.GetTempPath(), "soltara-" + Guid.NewGuid().ToString("N"));
    protected readonly SeldeVia.Application App = new SeldeVia.Application();
    protected readonly clUtility Utility = new clUtility();

    static SoltaRaTest()
    {
        // clPdf reads HKLM's CommonFilesDir: a copy of the seeded registry holds it.
        string registry = Path.Combine(Path.GetTempPath(), "soltara-registry");
        if (Directory.Exists(registry))
            Directory.Delete(registry, true);
        foreach (string file in Directory.GetFiles(Path.Combine(Bin, "registry"), "*", SearchOption.AllDirectories))
        {
            string copy = registry + file.Substring(Path.Combine(Bin, "registry").Length);
            Directory.CreateDirectory(Path.GetDirectoryName(copy));
            File.Copy(file, copy);
        }
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", registry);
        UseResources(Bin);
    }

    protected SoltaRaTest()
    {
        foreach (string file in Directory.GetFiles(Path.Combine(Bin, "Drawings"), "*", SearchOption.AllDirectories))
        {
            string copy = Dir + file.Substring(Path.Combine(Bin, "Drawings").Length);
            Directory.CreateDirectory(Path.GetDirectoryName(copy));
            File.Copy(file, copy);
        }
    }

    /// <summary>
    /// clUtility makes its resources from the program's folder (the entry assembly's), which the
    /// test host doesn't have: they are made here from a folder holding Locale\ (or Translator.ini),
    /// as the program gets them from its own.
    /// </summary>
    protected static void UseResources(string folder)
    {
        Type manager = typeof(clUtility).Assembly.GetType("soltaRa.clResourcesManager");
        typeof(clUtility).GetField("rm", BindingFlags.NonPublic | BindingFlags.Static)
            .SetValue(null, Activator.CreateInstance(manager, Path.Combine(folder, "soltaRa.exe")));
    }

    /// <summary>A Windows path, as the converter builds them.</summary>
    protected string At(string name) => Dir + "\\" + name;

    protected SeldeVia.Document Open(string name) => App.Documents.Open(At(name));

    /// <summary>The converter's PCAD_SetWindowToPlot, which also notes each window it sets.</summary>
    protected CALLBACKSETWINPLOT SetWindowToPlot(List<double[]> windows) => (app, p1, p2) =>
    {
        windows?.Add(new[] { p1.x, p1.y, p2.x, p2.y });
        app.ActiveDocument.Layouts("Model").SetWindowToPlot(p1, p2);
    };

    /// <summary>The active drawing's model space as soltaRa walks it: items 1 to Count.</summary>
    protected List<SeldeVia.Entity> Items() =>
        Enumerable.Range(1, App.ActiveDocument.ModelSpace.Count).Select(i => App.ActiveDocument.ModelSpace.Item(i)).ToList();

    protected List<SeldeVia.BlockInsert> Inserts(string name) =>
        Items().Where(e => e.EntityName == "INSERT").Select(e => new SeldeVia.BlockInsert(e))
            .Where(b => b.Name.Equals(name, StringComparison.OrdinalIgnoreCase)).OrderBy(b => b.InsertionPoint.x).ToList();

    protected string Attribute(SeldeVia.BlockInsert block, string tag) => Utility.getAttributeValueInBlock(block, tag);

    /// <summary>The texts of each page of a PDF (one content stream a page, in page order).</summary>
    protected static List<string[]> Pages(string pdf) =>
        Regex.Matches(File.ReadAllText(pdf), @"stream\r?\n(.*?)endstream", RegexOptions.Singleline).Cast<Match>()
            .Select(page => Regex.Matches(page.Value, @"\((.*?)\) Tj").Cast<Match>().Select(m => m.Groups[1].Value).ToArray()).ToList();

    /// <summary>
    /// Runs action while a timer answers the modal dialogs it opens (message boxes, file dialogs):
    /// answer clicks or closes each one, by default it is closed. Returns their captions.
    /// </summary>
    protected static List<string> WithDialogs(Action action, Action<Form> answer = null)
    {
        var answered = new List<Form>();
        using var timer = new System.Windows.Forms.Timer { Interval = 100 };
        timer.Tick += (sender, e) =>
        {
            foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f.Modal && !answered.Contains(f)).ToList())
            {
                answered.Add(dialog);
                (answer ?? (f => f.Close()))(dialog);
            }
        };
        timer.Start();
        action();
        return answered.Select(f => f.Text).ToList();
    }

    public virtual void Dispose()
    {
        App.Quit();
        Directory.Delete(Dir, true);
    }
}
