/*
 * Deletes files matching ica*.tmp in the user temp folder and skips any that cannot be deleted,
 * such as locked files.
 */
using System.IO;

namespace soltaRa
{
    public class clTemporaryFolder
    {
        public void Sanitize()
        {
            string[] lst = Directory.GetFiles(Path.GetTempPath(), "ica*.tmp");

            foreach (string s in lst)
            {
                try
                {
                    File.Delete(s);
                }
                catch { }
            }
        }
    }
}
