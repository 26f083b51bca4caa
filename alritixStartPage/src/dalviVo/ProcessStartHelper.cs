/*
 * Starts a file, URL or executable through the operating-system shell, so documents and links open
 * in their associated handler; the second overload also passes command-line arguments.
 */
using System.Diagnostics;

namespace dalviVo
{
    class ProcessStartHelper
    {
        /// <summary>
        /// Prepare and start a Process with UseShellExecute = true
        /// </summary>
        public static Process StartProcessWithShellExecute(string s)
        {
            return Process.Start(new ProcessStartInfo(s) { UseShellExecute = true });
        }

        public static Process StartProcessWithShellExecute(string exe, string args)
        {
            return Process.Start(new ProcessStartInfo(exe, args) { UseShellExecute = true });
        }

    }
}
