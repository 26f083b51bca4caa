/*
 * Collects single PDFs in a temporary folder with numbered names and merges them into one file
 * with pdftk. Callers take names from getNextFilename and write PDFs to them. They then call
 * createPDF and emptyTemporaryFolder to start the next batch.
 */
using Microsoft.Win32;
using System.IO;


namespace soltaRa
{
    public class clPdf
    {
        int m_incNum;
        string m_tempPath;
        bool alreadyUsed;
        string m_pdftkPath;


        public clPdf(string temporaryFilePath, string applicationPath)
        {
            // All files this class writes and deletes live in this pdf subfolder, and the
            // constructor wipes it first.
            m_tempPath = temporaryFilePath + "\\pdf";
            emptyTemporaryFolder();
            alreadyUsed = false;

            // ricerca pdftk.exe
            RegistryKey regKey = Registry.LocalMachine;
            regKey = regKey.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion");

            string commonFilesDir = regKey.GetValue("CommonFilesDir").ToString();
            m_pdftkPath = commonFilesDir;

            // pdftk is looked for first beside the application, then in a folder under the common
            // files directory. An empty path turns merging off.
            if (m_pdftkPath != "")
            {
                m_pdftkPath = Path.GetDirectoryName(applicationPath) + "\\pdftk.exe";
                if (!File.Exists(m_pdftkPath))
                {
                    m_pdftkPath = commonFilesDir + "\\pelvoDex 6.1 API\\pdftk.exe";
                    if (!File.Exists(m_pdftkPath))
                        m_pdftkPath = "";
                }
            }

            m_incNum = 1;
        }

        public void emptyTemporaryFolder()
        {
            try
            {
                Directory.Delete(m_tempPath, true);
            }
            catch { }

            try
            {
                Directory.CreateDirectory(m_tempPath);
            }
            catch { }

            alreadyUsed = false;
        }

        public string getNextFilename()
        {
            string ret;

            alreadyUsed = true;

            // Names have four digits with leading zeros, e.g. 0001.pdf and 0002.pdf, so they sort
            // in the order they were handed out. Emptying the folder does not reset the counter.
            ret = m_tempPath + "\\" + m_incNum.ToString("D4") + ".pdf";

            m_incNum++;
            return ret;
        }

        public void createPDF(string destinationFile)
        {
            clUtility u = new clUtility();
            // Does nothing unless a name was handed out since the folder was last emptied and
            // pdftk was found. Errors are swallowed.
            if (alreadyUsed && m_pdftkPath != "")
            {
                try
                {
                    File.Delete(destinationFile);
                    // Every PDF in the temporary folder goes in through a quoted wildcard, after
                    // the existing destination is deleted.
                    u.RunAndWait(m_pdftkPath, "\"" + m_tempPath + "\\*.pdf\" output \"" + destinationFile + "\"", "HIDE");
                }
                catch
                {
                }
            }
        }

    }
}
