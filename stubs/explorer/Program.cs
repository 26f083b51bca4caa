// Stand-in for explorer.exe, the Windows file manager, which the converter starts on the
// destination folder when its drawings are done. It opens no window: it prints the folder (a
// Windows path becomes a Unix one; an unquoted path with spaces comes as several arguments)
// and the names of the files and folders in it.
using System;
using System.IO;

static class Program
{
    static int Main(string[] args)
    {
        string folder = string.Join(" ", args).Replace('\\', '/');
        if (!Directory.Exists(folder))
        {
            Console.Error.WriteLine("explorer: no folder " + folder);
            return 1;
        }
        Console.WriteLine(folder);
        foreach (string entry in Directory.GetFileSystemEntries(folder))
            Console.WriteLine("  " + Path.GetFileName(entry));
        return 0;
    }
}
