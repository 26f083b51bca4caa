/*
 * Drives IxlaRen's install mode: run with no arguments, it reads updates.mft from its temp folder,
 * unpacks the listed zip and runs the ManifestHeader.mft script inside it against the app's
 * install folder. Downloaded places one package, a two-line manifest and the installingUpdates.try
 * marker, then runs IxlaRen until a success or error line appears. The tests then check files,
 * registry values and leftovers. A failing script must keep the old PatchLevel and leave the
 * marker in place.
 */
using System.Diagnostics;

namespace IxlaRen.Tests;

/// <summary>With %TEMP%\IxlaRen\updates.mft present IxlaRen installs the packages it lists.</summary>
public class InstallModeTests : UpdaterTest
{
    /// <summary>
    /// Registry keys read back by RegistryValue. The failure tests expect pelnoVia's PatchLevel to
    /// stay at its seeded 3.
    /// </summary>
    const string EXI = "zallanex electric s.p.a./pelnovia/6.0", EPD = "zallanex electric/ecostruxurepowerdesign_annapurna/1.0";

    public InstallModeTests(Machine machine) : base(machine) { }

    string Downloaded(string app, string manifest, params (string name, string text)[] files)
    {
        Machine.Zip(Path.Combine(machine.TempDir, app + "_update.zip"), manifest, files);
        // The manifest holds the app code on its first line and the zip name on its second.
        File.WriteAllText(Path.Combine(machine.TempDir, "updates.mft"), app + "\n" + app + "_update.zip\n");
        // This marker is removed by a successful install and left behind by a failed one.
        File.WriteAllText(Path.Combine(machine.TempDir, "installingUpdates.try"), "");
        // The awaited strings cover success and several error wordings, so a failure ends the wait
        // at once instead of after Await's 60 s limit.
        return machine.RunIxlaRen("", "aggiornata con successo", "Errore", "rror", "non trovato");
    }

    [Fact]
    public void RunsTheManifestScriptAndWritesTheNewVersion()
    {
        var app = machine.InstallDir("pelnoVia");
        File.WriteAllText(Path.Combine(app, "old.txt"), "old");
        File.WriteAllText(Path.Combine(app, "gone.txt"), "");
        Directory.CreateDirectory(Path.Combine(app, "obsolete", "sub"));

        // Each supported command is used once. Quoted paths may contain spaces, and
        // %TargetAppRootDir% and %TempExtractDir% resolve to the install folder and the unpacked
        // zip. $EXECANDWAIT runs /bin/mkdir with an unquoted argument.
        var log = Downloaded("EXI", string.Join("\n",
            "$NEWAPPVERSION 4",
            "$MKDIR \"%TargetAppRootDir%\\new dir\"",
            "$COPYFILE \"%TempExtractDir%\\a.txt\" \"%TargetAppRootDir%\\new dir\\a.txt\"",
            "$RENAMEFILE \"%TargetAppRootDir%\\old.txt\" \"%TargetAppRootDir%\\renamed.txt\"",
            "$ERASEFILE \"%TargetAppRootDir%\\gone.txt\"",
            "$RMDIR \"%TargetAppRootDir%\\obsolete\"",
            "$EXECANDWAIT /bin/mkdir %TargetAppRootDir%/made"), ("a.txt", "new"));

        Assert.Contains("Applicazione aggiornata con successo", log);
        Assert.Equal("new", File.ReadAllText(Path.Combine(app, "new dir", "a.txt")));
        Assert.Equal("old", File.ReadAllText(Path.Combine(app, "renamed.txt")));
        Assert.False(File.Exists(Path.Combine(app, "old.txt")) || File.Exists(Path.Combine(app, "gone.txt")) || Directory.Exists(Path.Combine(app, "obsolete")));
        Assert.True(Directory.Exists(Path.Combine(app, "made")));
        // For this app $NEWAPPVERSION is written as PatchLevel, while the other apps get Version.
        Assert.Equal("4", machine.RegistryValue(EXI, "PatchLevel"));
        Assert.False(File.Exists(Path.Combine(machine.TempDir, "installingUpdates.try")));
        Assert.False(File.Exists(Path.Combine(machine.TempDir, "EXI_update.zip")));
    }

    [Fact]
    public void WaitsForTheAppToCloseFirst()
    {
        // A copy of /bin/sleep under this name runs for 3 s, and IxlaRen has to wait for it to
        // exit before installing.
        var app = Path.Combine(machine.Root, "EcoStruxure_Power_Design");
        File.Copy("/bin/sleep", app, true);
        using var running = Process.Start(app, "3");

        var log = Downloaded("EPD", "$NEWAPPVERSION 1.0.1\n");

        Assert.Contains("In attesa della chiusura dell'applicazione...", log);
        Assert.True(running.HasExited);
        Assert.Equal("1.0.1", machine.RegistryValue(EPD, "Version"));
    }

    [Fact]
    public void RefusesXdeltaAndStopsAtTheFirstFailingCommand()
    {
        // $XDELTA is refused and the $MKDIR after it must not run. PatchLevel stays 3 and the
        // marker stays in place.
        var log = Downloaded("EXI", "$NEWAPPVERSION 4\n$XDELTA a b\n$MKDIR \"%TargetAppRootDir%\\after\"\n");

        Assert.Contains("Errore nel manifest: comando non supportato: $XDELTA a b", log);
        Assert.False(Directory.Exists(Path.Combine(machine.InstallDir("pelnoVia"), "after")));
        Assert.Equal("3", machine.RegistryValue(EXI, "PatchLevel"));
        Assert.True(File.Exists(Path.Combine(machine.TempDir, "installingUpdates.try")));

        // A $COPYFILE whose source is not in the zip fails the same way, without changing the
        // version.
        log = Downloaded("EXI", "$NEWAPPVERSION 4\n$COPYFILE \"%TempExtractDir%\\missing.txt\" \"%TargetAppRootDir%\\x.txt\"\n");

        Assert.Contains("Errore durante l'esecuzione del comando '$COPYFILE", log);
        Assert.Equal("3", machine.RegistryValue(EXI, "PatchLevel"));
    }

    [Fact]
    public void RefusesAManifestWithoutANewVersion()
    {
        // Without $NEWAPPVERSION the whole script is refused before its $MKDIR can run.
        Assert.Contains("Errore nel manifest: nuova versione non trovata", Downloaded("EXI", "$MKDIR \"%TargetAppRootDir%\\x\"\n"));
        Assert.False(Directory.Exists(Path.Combine(machine.InstallDir("pelnoVia"), "x")));
    }

    [Fact]
    public void ReportsWhatItCannotFind()
    {
        // Three failures in turn: a listed zip missing from the temp folder, an app code IxlaRen
        // does not support, and a known app whose install folder has been deleted.
        File.WriteAllText(Path.Combine(machine.TempDir, "updates.mft"), "EXI\nEXI_9.zip\n");
        Assert.Contains("File di aggiornamento EXI_9.zip non trovato", machine.RunIxlaRen("", "non trovato"));

        File.WriteAllText(Path.Combine(machine.TempDir, "updates.mft"), "XYZ\nXYZ_1.zip\n");
        Assert.Contains("Update script error. The Application name is not supported", machine.RunIxlaRen("", "not supported"));

        Directory.Delete(machine.InstallDir("pelnoVia"));
        File.WriteAllText(Path.Combine(machine.TempDir, "updates.mft"), "EXI\nEXI_4.zip\n");
        Assert.Contains("Errore: path di installazione non valido: " + machine.InstallDir("pelnoVia"), machine.RunIxlaRen("", "non valido"));
    }
}
