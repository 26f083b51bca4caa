// Stand-in for pdftk.exe, the PDF toolkit with which clPdf.createPDF merges the sheet PDFs: it
// hands the work on to Debian's pdftk-java (the "pdftk" command on PATH). The Windows paths it
// is given become Unix ones, and an input pattern such as "folder\*.pdf" becomes the matching
// files in name order; the other arguments (output and the file) go on as they are.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;

static class Program
{
    static int Main(string[] args)
    {
        var arguments = args.SelectMany(argument => Expand(argument.Replace('\\', '/')));
        var startInfo = new ProcessStartInfo("pdftk", string.Join(" ", arguments.Select(Quote))) { UseShellExecute = false };
        using (var process = Process.Start(startInfo))
        {
            process.WaitForExit();
            return process.ExitCode;
        }
    }

    static string[] Expand(string argument)
    {
        string pattern = Path.GetFileName(argument);
        if (pattern.IndexOfAny(new[] { '*', '?' }) < 0)
            return new[] { argument };
        string[] files = Directory.GetFiles(Path.GetDirectoryName(argument), pattern);
        Array.Sort(files, StringComparer.Ordinal);
        return files;
    }

    static string Quote(string argument) => "\"" + argument.Replace("\"", "\\\"") + "\"";
}
