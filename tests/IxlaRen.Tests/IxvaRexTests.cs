/*
 * Calls the IxvaRex library the way the suite's programs do, against the local update server. It
 * covers the update check with its usage data, the user-data call, and the hand-off to IxlaRen
 * that installs what the check downloaded. Check turns the asynchronous callback into a list of
 * results and blocks until a final one arrives. Package places a one-line manifest zip on a
 * channel. The server logs each query to received.log, which the tests read back.
 */
using System.Diagnostics;
using IxvaRex;
using Newtonsoft.Json;

namespace IxlaRen.Tests;

/// <summary>IxvaRex as the suite's programs call it.</summary>
public class IxvaRexTests : UpdaterTest
{
    const string EPD = "zallanex electric/ecostruxurepowerdesign_annapurna/1.0";

    public IxvaRexTests(Machine machine) : base(machine) { }

    /// <summary>
    /// The usage counter travels with the query and is looked for in received.log.
    /// </summary>
    static UpdateQuery Query(string channel = "0") => new UpdateQuery
    {
        appCode = "EPD", appChannel = channel, country = "IT", appVer = "1.0.0", guid = "prj-1",
        ints = { new CounterInt { PrjGuid = "prj-1", Key = "drawings", Value = 3 } }
    };

    void Package(string channel, string version) =>
        Machine.Zip(Path.Combine(machine.Packages, "EPD", channel, "EPD_" + version + ".zip"), "$NEWAPPVERSION " + version + "\n");

    /// <summary>The check as a program runs it, its callback answering yes to the download or not.</summary>
    static CheckResult[] Check(UpdateQuery query, bool download = true)
    {
        var results = new List<CheckResult>();
        using var done = new ManualResetEventSlim();
        IxvaRex.IxvaRex.CheckForUpdatesAndSendUsageData(query, result =>
        {
            results.Add(result);
            // The callback's answer is true for every result, except UpdatesAvailable when
            // download is false.
            bool go = result != CheckResult.UpdatesAvailable || download;
            // The wait ends on any result other than UnauthorizedSuperUser, which is followed by a
            // retry, or UpdatesAvailable with the download accepted, which is followed by
            // UpdatesDownloaded. For example, a superuser channel yields UnauthorizedSuperUser,
            // then UpdatesAvailable, then UpdatesDownloaded, and only the last of these sets done.
            if (result != CheckResult.UnauthorizedSuperUser && (result != CheckResult.UpdatesAvailable || !go))
                done.Set();
            return go;
        }, q => JsonConvert.SerializeObject(q), r => JsonConvert.DeserializeObject<IxvaRex.IxvaRex.UpdateResponse>(r));
        // The 60 s bound makes a callback that never reaches a final result fail the test instead
        // of hanging it.
        Assert.True(done.Wait(TimeSpan.FromSeconds(60)));
        return results.ToArray();
    }

    [Fact]
    public void CheckSendsTheUsageDataAndDownloadsTheNewerPackages()
    {
        Package("0", "1.0.1");

        Assert.Equal(new[] { CheckResult.UpdatesAvailable, CheckResult.UpdatesDownloaded }, Check(Query()));
        // The check writes updates.mft and copies the zip byte for byte into the temp folder,
        // ready for install mode.
        Assert.Equal("EPD\nEPD_1.0.1.zip\n", File.ReadAllText(Path.Combine(machine.TempDir, "updates.mft")));
        Assert.Equal(File.ReadAllBytes(Path.Combine(machine.Packages, "EPD", "0", "EPD_1.0.1.zip")), File.ReadAllBytes(Path.Combine(machine.TempDir, "EPD_1.0.1.zip")));
        var query = File.ReadAllText(Path.Combine(machine.Packages, "received.log"));
        Assert.Contains("\"appVer\":\"1.0.0\"", query);
        Assert.Contains("\"Key\":\"drawings\",\"Value\":3", query);
    }

    [Fact]
    public void TheCallerMayDeclineTheDownload()
    {
        Package("0", "1.0.1");

        Assert.Equal(new[] { CheckResult.UpdatesAvailable }, Check(Query(), download: false));
        Assert.False(File.Exists(Path.Combine(machine.TempDir, "updates.mft")));
    }

    [Fact]
    public void ASuperuserChannelIsRefusedAndTheDefaultChannelAnswers()
    {
        // Channel 1 holds a newer 1.0.5 but is refused. The check falls back to channel 0 and
        // rewrites query.appChannel in place, so only 1.0.1 is downloaded.
        Package("1", "1.0.5");
        Package("0", "1.0.1");
        var query = Query("1");

        Assert.Equal(new[] { CheckResult.UnauthorizedSuperUser, CheckResult.UpdatesAvailable, CheckResult.UpdatesDownloaded }, Check(query));
        Assert.Equal("0", query.appChannel);
        Assert.Equal("EPD\nEPD_1.0.1.zip\n", File.ReadAllText(Path.Combine(machine.TempDir, "updates.mft")));
    }

    [Fact]
    public void AServerOutOfReachIsAnInternalError()
    {
        // Nothing listens on port 1 of loopback. Reset restores SrvAddress before the next test.
        IxvaRex.IxvaRex.SrvAddress = "http://127.0.0.1:1/";

        Assert.Equal(new[] { CheckResult.InternalError }, Check(Query()));
    }

    [Fact]
    public void UpdateIdmsUserDataSendsTheUserData()
    {
        IxvaRex.IxvaRex.UpdateIDMSUserData("fed-7", "L1", "L2", "MI", "TO", q => JsonConvert.SerializeObject(q));

        // The log is polled with Await because the line may be written after the call returns.
        Assert.Contains("/update/idms {\"FederatedID\":\"fed-7\",\"Level1\":\"L1\",\"Level2\":\"L2\",\"UserProvinceCode\":\"MI\",\"CompanyProvinceCode\":\"TO\"}",
            machine.Await(Path.Combine(machine.Packages, "received.log"), "/update/idms"));
    }

    [Fact]
    public void HandleUpdatesReadyToInstallStartsIxlaRenWhichInstallsThem()
    {
        Package("0", "1.0.1");
        var query = Query();
        // Running the check first puts updates.mft and the zip in place.
        Check(query);

        Assert.Equal(IxvaRex.IxvaRex.UpdatesReadyResult.OKTerminateNow, IxvaRex.IxvaRex.HandleUpdatesReadyToInstall(query));
        try
        {
            Assert.Contains("Applicazione aggiornata con successo", machine.AwaitLog("aggiornata con successo", "Errore"));
            Thread.Sleep(3500); // Mono writes a changed registry key to its file 3 s later
            Assert.Equal("1.0.1", machine.RegistryValue(EPD, "Version"));
            Assert.False(File.Exists(Path.Combine(machine.TempDir, "installingUpdates.try")));
        }
        finally
        {
            // the IxlaRen that IxvaRex started beside itself waits for the user to close it
            var beside = Path.GetDirectoryName(typeof(IxvaRex.IxvaRex).Assembly.Location);
            // Scans /proc for processes whose command line names IxlaRen.exe in IxvaRex's folder
            // and kills them. IOException covers processes that exit during the scan.
            foreach (var dir in Directory.GetDirectories("/proc").Where(d => char.IsDigit(Path.GetFileName(d)[0])))
                try
                {
                    var command = File.ReadAllText(Path.Combine(dir, "cmdline"));
                    if (command.Contains(beside) && command.Contains("IxlaRen.exe"))
                        Process.GetProcessById(int.Parse(Path.GetFileName(dir))).Kill();
                }
                catch (IOException) { }
        }
    }

    [Fact]
    public void HandleUpdatesReadyToInstallWithNothingDownloadedOrAnInstallUnderWay()
    {
        // With no updates.mft there is nothing to install.
        Assert.Equal(IxvaRex.IxvaRex.UpdatesReadyResult.NoUpdatesToInstall, IxvaRex.IxvaRex.HandleUpdatesReadyToInstall(Query()));

        File.WriteAllText(Path.Combine(machine.TempDir, "updates.mft"), "EPD\nEPD_1.0.1.zip\n");
        File.WriteAllText(Path.Combine(machine.TempDir, "installingUpdates.try"), "");

        // With the marker already present the handler refuses. The temp folder must end up empty,
        // so both updates.mft and the marker are deleted.
        Assert.Equal(IxvaRex.IxvaRex.UpdatesReadyResult.LockFileAlreadyInPlace, IxvaRex.IxvaRex.HandleUpdatesReadyToInstall(Query()));
        Assert.Empty(Directory.GetFileSystemEntries(machine.TempDir));
    }
}
