/*
 * NewProject builds a project with a board tree, a KNX line, an hvac section and a cabling
 * project. Save and Load pass it through a DataContractSerializer given the extra known types.
 * RunConverter calls the HVACConverter program's Main in this process through reflection and
 * returns its console lines: a status word, then, on success, the path of the converted file.
 */
using System.Collections.ObjectModel;
using System.Reflection;
using System.Runtime.Serialization;
using dalviVo.ICabling;
using dalviVo.ICabling.Models;

namespace dalviVo.Tests;

/// <summary>
/// A saved project written and read with the known types the program uses, and the HVACConverter
/// program that strips its hvac section.
/// </summary>
public class ProjectFileTests
{
    /// <summary>
    /// The listed types pass through both AddTypes helpers before the serializer gets them.
    /// </summary>
    static readonly Type[] KnownTypes = CablingSerialization.AddTypes(HVACSerialization.AddTypes(new[] {
        typeof(TElPlnData), typeof(TElColData), typeof(KnxPlant), typeof(KnxDevice), typeof(VelbeTro.Folder), typeof(TypicalItem) }));

    static DataContractSerializer Serializer() => new(typeof(TElPrjData), KnownTypes);

    internal static TElPrjData NewProject()
    {
        var prj = new TElPrjData { name = "Hospital", plnTree = new ObservableCollection<TElPlnData>(), knxPlnTree = new ObservableCollection<KnxPlant>() };
        var main = new TElPlnData { name = "QGBT", prjData = prj, cols = new TElColData() };
        var sub = new TElPlnData { name = "Q1", prjData = prj, parent = main };
        main.children.Add(sub);
        prj.plnTree.Add(main);
        var device = new KnxDevice { Description = "dimmer", Items = new ObservableCollection<KnxItem>() };
        var knx = new KnxPlant { ContainerPlant = main, Description = "KNX line", Items = new ObservableCollection<KnxItem> { device } };
        knx.colPln = new KnxColPropColPln { valUser = new VelbeTro.Folder { fol_name = "Kit" } };
        prj.knxPlnTree.Add(knx);
        // btProject points back to the project; the read-back test checks that it loads as that
        // same object.
        prj.hvac = new HVACProject { btProject = prj };
        prj.ICablingProject = new CablingProject();
        prj.usrKu0.valUser = 0.8;
        return prj;
    }

    internal static string Save(TElPrjData prj)
    {
        // GetTempFileName makes an empty file, which File.Create overwrites.
        string fn = Path.GetTempFileName();
        using (var fs = File.Create(fn))
            Serializer().WriteObject(fs, prj);
        return fn;
    }

    static TElPrjData Load(string fn)
    {
        using var fs = File.OpenRead(fn);
        return (TElPrjData)Serializer().ReadObject(fs);
    }

    static string[] RunConverter(params string[] args)
    {
        // Main is non-public and static; the true argument makes an unloadable HVACConverter type
        // throw.
        var main = Type.GetType("HVACConverter.Program, HVACConverter", true)!
            .GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic)!;
        var old = Console.Out;
        var output = new StringWriter();
        Console.SetOut(output);
        // Console output is restored in finally even if Main throws.
        try { main.Invoke(null, new object[] { args }); }
        finally { Console.SetOut(old); }
        // Empty lines are dropped, so index 0 is the first line written.
        return output.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
    }

    [Fact]
    public void ConverterDropsTheHvacSectionIntoATempFile()
    {
        string fn = Save(NewProject());
        string[] lines = RunConverter(fn);
        Assert.Equal("SUCCESS", lines[0]);
        // The output goes to a new file, and the input file keeps its hvac section.
        Assert.NotEqual(fn, lines[1]);
        TElPrjData converted = Load(lines[1]);
        Assert.Null(converted.hvac);
        Assert.NotNull(Load(fn).hvac);
        Assert.Equal("Q1", converted.plnTree[0].children[0].name);
        Assert.Equal("Kit", ((VelbeTro.Folder)((KnxPlant)converted.knxPlnTree[0]).colPln.valUser).fol_name);
        Assert.NotNull(converted.ICablingProject);
        File.Delete(fn);
        File.Delete(lines[1]);
    }

    [Fact]
    public void ConverterFailsWithoutAProjectFile()
    {
        // With no argument, or with a file whose root is not a project, the status is FAILED.
        Assert.Equal("FAILED", RunConverter()[0]);
        string fn = Path.GetTempFileName();
        File.WriteAllText(fn, "<TElColData/>");
        Assert.Equal("FAILED", RunConverter(fn)[0]);
        File.Delete(fn);
    }

    [Fact]
    public void ProjectReadsBackWithSharedObjectsAndFilledProperties()
    {
        TElPrjData prj = NewProject();
        string fn = Save(prj);
        TElPrjData back = Load(fn);
        File.Delete(fn);
        TElPlnData main = back.plnTree[0];
        // References come back as the same objects, not copies: the project, the parent board, the
        // KNX container and hvac's btProject.
        Assert.Same(back, main.prjData);
        Assert.Same(main, main.children[0].parent);
        Assert.Same(main, back.knxPlnTree[0].ContainerPlant);
        Assert.Same(back, back.hvac.btProject);
        Assert.Equal(0.8, back.usrKu0.valUser);
        Assert.Equal(prj.guid, back.guid);
        // [OnDeserialized] Init fills in the property objects that the file did not hold.
        Assert.NotNull(main.children[0].usrKu1);
        Assert.NotNull(main.cols.sum);
        // GetFlatPlnList puts the parent board before its child.
        Assert.Equal(new[] { "QGBT", "Q1" }, back.GetFlatPlnList.Select(p => p.name));
    }
}
