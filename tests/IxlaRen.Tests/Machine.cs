using System.Diagnostics;
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Xml.Linq;

namespace IxlaRen.Tests;

[CollectionDefinition("IxlaRen")]
public class IxlaRenCollection : ICollectionFixture<Machine> { }

/// <summary>
/// This machine as IxlaRen finds it: its temp folder, the seeded registry (a copy of
/// stubs/registry) whose install folders lie here, the update server stand-in on a free loopback
/// port, a window manager on the display, and IxlaRen installed with its setting pointing there.
/// </summary>
public sealed class Machine : IDisposable
{
    public readonly string Root, Packages, Registry, Program, TempDir, Address;
    static readonly string Output = Path.GetDirectoryName(typeof(Machine).Assembly.Location);
    readonly UpdateServer.UpdateServer server;
    readonly Process windowManager;

    public Machine()
    {
        Root = Directory.CreateDirectory("/tmp/IxlaRen.Tests-" + Guid.NewGuid().ToString("N")).FullName;
        TempDir = Path.Combine(Path.GetTempPath(), "IxlaRen");
        Packages = Path.Combine(Root, "packages");
        Registry = Path.Combine(Root, "registry");
        Program = Directory.CreateDirectory(Path.Combine(Root, "program")).FullName;
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Registry);

        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        Address = "http://127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port + "/";
        listener.Stop();
        server = new UpdateServer.UpdateServer(Packages, new Uri(Address).Port);
        server.Start();

        foreach (var file in new[] { "IxlaRen.exe", "IxvaRex.dll", "Newtonsoft.Json.dll" })
            File.Copy(Path.Combine(Output, file), Path.Combine(Program, file));
        File.WriteAllText(Path.Combine(Program, "IxlaRen.exe.config"),
            File.ReadAllText(Path.Combine(Output, "IxlaRen.exe.config")).Replace("http://127.0.0.1:8765/", Address));

        // Form1's work starts on Activated, which needs a window manager
        windowManager = Process.Start(new ProcessStartInfo("matchbox-window-manager") { UseShellExecute = false });
    }

    /// <summary>Each test starts from a fresh temp folder, registry, install folders and server store.</summary>
    public void Reset()
    {
        foreach (var dir in new[] { TempDir, Packages, Registry, Path.Combine(Root, "Zallanex") })
            if (Directory.Exists(dir))
                Directory.Delete(dir, true);
        Directory.CreateDirectory(TempDir);
        Directory.CreateDirectory(Packages);
        foreach (var seeded in Directory.GetFiles(Path.Combine(Output, "registry"), "values.xml", SearchOption.AllDirectories))
        {
            var copy = Registry + seeded.Substring(Path.Combine(Output, "registry").Length);
            Directory.CreateDirectory(Path.GetDirectoryName(copy));
            File.WriteAllText(copy, File.ReadAllText(seeded).Replace("/tmp/Zallanex", Path.Combine(Root, "Zallanex")));
        }
        foreach (var app in new[] { "i-project", "pelnoVia", "PowerDesign", "PowerBuild" })
            Directory.CreateDirectory(InstallDir(app));
        IxvaRex.IxvaRex.SrvAddress = Address;
    }

    public string InstallDir(string app) => Path.Combine(Root, "Zallanex", app);

    /// <summary>A value as IxlaRen left it in the registry's files.</summary>
    public string RegistryValue(string key, string name) =>
        XDocument.Load(Path.Combine(Registry, "LocalMachine", "software", key, "values.xml")).Root
            .Elements("value").Single(v => (string)v.Attribute("name") == name).Value;

    /// <summary>An update package: its ManifestHeader.mft and the files it carries.</summary>
    public static void Zip(string path, string manifest, params (string name, string text)[] files)
    {
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        File.Delete(path);
        using var zip = ZipFile.Open(path, ZipArchiveMode.Create);
        foreach (var (name, text) in files.Prepend(("ManifestHeader.mft", manifest)))
            using (var writer = new StreamWriter(zip.CreateEntry(name).Open()))
                writer.Write(text);
    }

    /// <summary>Runs IxlaRen as a user starts it until its log holds one of the awaited lines.</summary>
    public string RunIxlaRen(string arguments, params string[] awaited)
    {
        File.Delete(Path.Combine(TempDir, "IxlaRen.log"));
        using var ixlaRen = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Program, "IxlaRen.exe") + "\" " + arguments) { UseShellExecute = false });
        try
        {
            var log = AwaitLog(awaited);
            Thread.Sleep(3500); // Mono writes a changed registry key to its file 3 s later
            return log;
        }
        finally
        {
            if (!ixlaRen.HasExited)
                ixlaRen.Kill();
            ixlaRen.WaitForExit();
        }
    }

    public string AwaitLog(params string[] awaited) => Await(Path.Combine(TempDir, "IxlaRen.log"), awaited);

    public string Await(string file, params string[] awaited)
    {
        string text = "";
        for (var watch = Stopwatch.StartNew(); watch.Elapsed < TimeSpan.FromSeconds(60) && !awaited.Any(text.Contains); Thread.Sleep(200))
        {
            try { text = File.ReadAllText(file); }
            catch (IOException) { }
        }
        return text;
    }

    public void Dispose()
    {
        server.Stop();
        if (!windowManager.HasExited)
            windowManager.Kill();
        Directory.Delete(Root, true);
        Directory.Delete(TempDir, true);
    }
}

/// <summary>Base of the tests: each one starts from Machine.Reset().</summary>
[Collection("IxlaRen")]
public abstract class UpdaterTest
{
    protected readonly Machine machine;

    protected UpdaterTest(Machine machine)
    {
        this.machine = machine;
        machine.Reset();
    }
}
