namespace alritixStartPage.Tests;

// The start page's registry reads (the rest of it is WPF, which does not run here). The machine
// store is a temporary folder; Mono keeps the user store in the home folder, so the recent list
// test puts back the values it found there.
public class RegistryTests
{
    const string MachineKey = @"SOFTWARE\WOW6432Node\Zallanex Electric s.p.a.\i-project\6.0";
    const string UserKey = @"SOFTWARE\Zallanex Electric s.p.a.\i-project\6.0";

    static RegistryTests()
    {
        var store = Path.Combine(Path.GetTempPath(), "alritixStartPage.Tests");
        if (Directory.Exists(store))
            Directory.Delete(store, true);
        Directory.CreateDirectory(store);
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", store);
    }

    [Fact]
    public void MainProgramPathComesFromInstallDirOrTheDefaultFolder()
    {
        Assert.Equal(@"c:\i-project\bin\dalviVo.exe", alritixStartPage.Registry.GetIProjextExePath());

        using (var key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(MachineKey))
            key.SetValue("InstallDir", @"d:\suite");
        Assert.Equal(@"d:\suite\bin\dalviVo.exe", alritixStartPage.Registry.GetIProjextExePath());
    }

    [Fact]
    public void RecentProjectsAreTheFiveMruSlotsInOrder()
    {
        object[] found;
        using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(UserKey))
            found = Enumerable.Range(0, 5).Select(i => key.GetValue("MRU" + i)).ToArray();
        try
        {
            SetMru(@"c:\p\a.elx", null, @"c:\p\b.emtx", null, null);
            Assert.Equal(new[] { @"c:\p\a.elx", "", @"c:\p\b.emtx", "", "" }, alritixStartPage.Registry.GetMRU());
        }
        finally
        {
            SetMru(found);
        }
    }

    static void SetMru(params object[] values)
    {
        using var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(UserKey);
        for (int i = 0; i < 5; i++)
            if (values[i] is null) key.DeleteValue("MRU" + i, false);
            else key.SetValue("MRU" + i, values[i]);
    }
}
