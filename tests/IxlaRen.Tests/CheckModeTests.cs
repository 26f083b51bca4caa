/*
 * Runs IxlaRen in check mode, with app code, channel, country and version as arguments, against
 * the local update server, and checks what it downloads, installs and records. Packages are zip
 * files placed under Packages/app/channel. Each test starts IxlaRen and waits for a success or
 * error line in its log. It then inspects the registry values, the install folder, the temp folder
 * and the query the server wrote to received.log.
 */
namespace IxlaRen.Tests;

/// <summary>IxlaRen.exe appCode channel country appVer asks the server, downloads and installs.</summary>
public class CheckModeTests : UpdaterTest
{
    /// <summary>
    /// Registry key paths, under LocalMachine/software, whose values.xml files RegistryValue reads.
    /// </summary>
    const string IPI = "zallanex electric s.p.a./i-project/6.0", EPB = "zallanex electric/ecostruxurepowerbuild_annapurna/1.0";

    public CheckModeTests(Machine machine) : base(machine) { }

    [Fact]
    public void DownloadsTheNewerPackagesAndInstallsThemInOrder()
    {
        // Two packages newer than 6.0.1 are created out of order, and the asserts hold only if
        // 6.0.2 runs first. 6.0.2 copies readme.txt to both readme.txt and kept.txt, then 6.0.3
        // erases readme.txt. That leaves kept.txt holding "6.0.2" and Version set to 6.0.3.
        Machine.Zip(Path.Combine(machine.Packages, "IPI", "0", "IPI_6.0.3.zip"), "$NEWAPPVERSION 6.0.3\n$ERASEFILE \"%TargetAppRootDir%\\readme.txt\"\n");
        Machine.Zip(Path.Combine(machine.Packages, "IPI", "0", "IPI_6.0.2.zip"), "$NEWAPPVERSION 6.0.2\n$COPYFILE \"%TempExtractDir%\\readme.txt\" \"%TargetAppRootDir%\\readme.txt\"\n$COPYFILE \"%TempExtractDir%\\readme.txt\" \"%TargetAppRootDir%\\kept.txt\"\n", ("readme.txt", "6.0.2"));

        // Either line ends the wait, and the asserts then tell which one appeared.
        var log = machine.RunIxlaRen("IPI 0 IT 6.0.1", "aggiornata con successo", "Errore");

        Assert.Contains("Scaricamento aggiornamenti completato.", log);
        Assert.Contains("Applicazione aggiornata con successo", log);
        Assert.Equal("6.0.3", machine.RegistryValue(IPI, "Version"));
        Assert.Equal("6.0.2", File.ReadAllText(Path.Combine(machine.InstallDir("i-project"), "kept.txt")));
        Assert.False(File.Exists(Path.Combine(machine.InstallDir("i-project"), "readme.txt")));
        // The downloaded manifest is removed once its packages are installed.
        Assert.False(File.Exists(Path.Combine(machine.TempDir, "updates.mft")));
    }

    [Fact]
    public void TellsAnUpToDateAppSo()
    {
        // A package at the installed version is not offered as an update.
        Machine.Zip(Path.Combine(machine.Packages, "IPI", "0", "IPI_6.0.1.zip"), "$NEWAPPVERSION 6.0.1\n");

        var log = machine.RunIxlaRen("IPI 0 IT 6.0.1", "non ci sono nuovi aggiornamenti", "Errore");

        Assert.Contains("Messaggio dal server: non ci sono nuovi aggiornamenti disponibili.", log);
        Assert.Equal("6.0.1", machine.RegistryValue(IPI, "Version"));
    }

    [Fact]
    public void StopsWithoutItsFourArguments()
    {
        // With three arguments IxlaRen must stop before querying the server, so received.log must
        // not exist.
        Assert.Contains("Errore di avvio: parametri mancanti", machine.RunIxlaRen("IPI 0 IT", "parametri mancanti"));
        Assert.False(File.Exists(Path.Combine(machine.Packages, "received.log")));
    }

    [Fact]
    public void PowerBuildSendsItsInstalledPriceListsAndGetsTheNewerOnes()
    {
        var database = Path.Combine(machine.InstallDir("PowerBuild"), "database");
        // Installed price lists: IT has two dated files and one undated, FR has one, Common has a
        // far-future date, and ES holds only a non-list file. The query must send the newest date
        // per country (IT 20240301, FR 20230101), skip the undated name and leave out Common.
        foreach (var file in new[] { "IT/Codici_20240101.u8c", "IT/Codici_20240301.u8c", "IT/Codici_x.u8c", "FR/Codici_20230101.u8c", "Common/Codici_20990101.u8c", "ES/readme.txt" })
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(database, file)));
            File.WriteAllText(Path.Combine(database, file), "");
        }
        Machine.Zip(Path.Combine(machine.Packages, "EPB", "0", "PL_IT_20240601.zip"),
            "$PRICELISTDATE IT 20240601\n$COPYFILE \"%TempExtractDir%\\Codici_20240601.u8c\" \"%TargetAppRootDir%\\database\\IT\\Codici_20240601.u8c\"\n", ("Codici_20240601.u8c", "codes"));
        // The FR package is no newer than the installed 20230101. Its $COPYFILE x y names a
        // missing source, which the install tests show fails, so a successful run shows it was
        // skipped.
        Machine.Zip(Path.Combine(machine.Packages, "EPB", "0", "PL_FR_20230101.zip"), "$PRICELISTDATE FR 20230101\n$COPYFILE x y\n");

        var log = machine.RunIxlaRen("EPB 0 IT 2", "aggiornata con successo", "Errore");

        Assert.Contains("Applicazione aggiornata con successo", log);
        var query = File.ReadAllText(Path.Combine(machine.Packages, "received.log"));
        Assert.Contains("{\"Country\":\"IT\",\"LastValDate\":20240301}", query);
        Assert.Contains("{\"Country\":\"FR\",\"LastValDate\":20230101}", query);
        Assert.DoesNotContain("20990101", query);
        Assert.True(File.Exists(Path.Combine(database, "IT", "Codici_20240601.u8c")));
        // PatchLevel takes the fourth argument, 2, rather than a package version.
        Assert.Equal("2", machine.RegistryValue(EPB, "PatchLevel"));
    }
}
