/*
 * Looks up localized text for the host application, either from a shared spreadsheet set up by a
 * Translator.ini file next to the executable or from per-language .dat files in a Locale folder.
 * The constructor runs first: it may create the static XlsxFile, which then takes priority for
 * every instance, and it picks the language and software type by checking which executable sits in
 * the parent folder. GetResourceString reads the .dat file on its first call and caches the
 * result; the formatting and language-list methods are built on top of it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection.Emit;
using System.Text;
using Microsoft.Win32;

namespace soltaRa 
{
    class clResourcesManager
    {
        /// <summary>
        /// The value returned by GetCurrentSoftwareType is the position in this list. Undefined is
        /// 0 and is only the default before the constructor sets the field.
        /// </summary>
        private enum SoftwareType
        {
            Undefined,
            alriTix_pelnoVia,
            PowerBuild,
            PowerDesign
        };

        /// <summary>
        /// Registry key whose Locale value gives the language when the design executable is found.
        /// The build key on the next line is used the same way.
        /// </summary>
        private const string m_PDesignRegistry = @"HKEY_CURRENT_USER\Software\Zallanex Electric\EcoStruxurePowerDesign_Annapurna\1.0";
        private const string m_PBuildRegistry = @"HKEY_CURRENT_USER\Software\Zallanex Electric\EcoStruxurePowerBuild_Annapurna\1.0";
        private string m_CurrentFolder;
        private string m_CurrentLanguage;
        private SoftwareType m_CurrentSoftware;
        /// <summary>
        /// Key-value cache filled once, on the first .dat lookup, and reused for every later call.
        /// </summary>
        private Dictionary<string, string> m_ResourceStrings;
        
        /// <summary>
        /// Static, so one spreadsheet is shared by all instances; it stays null when there is no
        /// Translator.ini or no path in it.
        /// </summary>
        public static clXlsxManager XlsxFile;

        /// <summary>
        /// Returns the path from the last line that starts with XLSXFILE, in any case, after spaces
        /// and tabs are trimmed. The ninth character is skipped as the separator, so
        /// "XlsxFile=C:\a.xlsx" gives "C:\a.xlsx". Returns "" if no line matches.
        /// </summary>
        private string getXlsxPathFromIni(string fileName)
        {
            string filePath, readLine;
            filePath = "";
            readLine = System.String.Empty;
            char[] charsToTrim = { ' ', '\t' };

            StreamReader srLee = new StreamReader(fileName, Encoding.UTF8);
            while ((readLine = srLee.ReadLine()) != null)
            {
                readLine = readLine.Trim(charsToTrim);

                if (readLine.ToUpper().StartsWith("XLSXFILE") && readLine.Length > 8)
                {
                    readLine = readLine.Substring(9);
                    readLine = readLine.Trim(charsToTrim);
                    filePath = readLine;
                }
            }
            srLee.Close();
            return filePath;
        }

        /// <summary>
        /// Turns a column letter into a zero-based index: "LanguageColumn=C" gives 'C' - 'A' = 2,
        /// and no match gives 0. The text after the key must be exactly one character, or
        /// Convert.ToChar throws.
        /// </summary>
        private int getLanguageColumnFromIni(string fileName)
        {
            string columnText, readLine;
            int language = 0;

            columnText = "";
            readLine = System.String.Empty;
            char[] charsToTrim = { ' ', '\t' };

            StreamReader srLee = new StreamReader(fileName, Encoding.UTF8);
            while ((readLine = srLee.ReadLine()) != null)
            {
                readLine = readLine.Trim(charsToTrim);

                if (readLine.ToUpper().Contains("LANGUAGECOLUMN"))
                {
                    // Skips the 14-character key plus one separator, so the key has to start the
                    // trimmed line.
                    readLine = readLine.Substring(15);
                    readLine = readLine.Trim(charsToTrim);
                    columnText = readLine;
                }
            }
            srLee.Close();

            if (columnText != "")
            {
                language = Convert.ToChar(columnText) - 'A';
            }
            return language;
        }
        public int GetCurrentSoftwareType()
        {
            return (int)m_CurrentSoftware;
        }
        public clResourcesManager(string exePath)
        {
            string translatorName = "Translator.ini";
            string fileName;
            String exeFolder;
            int language;

            exeFolder = Path.GetDirectoryName(exePath);
            m_CurrentFolder = exeFolder;

            // Only the first instance that finds an ini file with a non-empty path creates the
            // shared spreadsheet. Later constructors leave it alone.
            if (XlsxFile == null)
            {
                if (System.IO.File.Exists(exeFolder + @"\" + translatorName))
                {
                    fileName = getXlsxPathFromIni(exeFolder + @"\" + translatorName);
                    language = getLanguageColumnFromIni(exeFolder + @"\" + translatorName);
                    if (fileName != "")
                    {
                        XlsxFile = new clXlsxManager(fileName, language);
                    }
                }
            }

            m_CurrentLanguage = GetCurrentLanguage(exeFolder);
        }

        /// <summary>
        /// Sets m_CurrentSoftware as a side effect. Registry.GetValue returns "" when the value is
        /// missing and null when the key is missing; both fall through to the installed-culture
        /// check.
        /// </summary>
        private string GetCurrentLanguage(string exeFolder)
        {
            string currentLanguage = "en";
            string realLocale;
            string pdExe = "EcoStruxure_Power_Design.exe";
            string pdRunningPath;
            string pbExe = "EcoStruxure_Power_Build.exe";
            string pbRunningPath;
            string appFolder;

            // Removes the last four characters of the executable's folder, for example
            // "C:\App\bin" becomes "C:\App", to find the host executables.
            appFolder = exeFolder.Substring(0, exeFolder.Length - 4);

            pdRunningPath = appFolder + @"\" + pdExe;
            pbRunningPath = appFolder + @"\" + pbExe;

            if (System.IO.File.Exists(pdRunningPath))
            {
                currentLanguage = (string)Registry.GetValue(m_PDesignRegistry, "Locale", "");
                m_CurrentSoftware = SoftwareType.PowerDesign;
            }
            else if (System.IO.File.Exists(pbRunningPath))
            {
                currentLanguage = (string)Registry.GetValue(m_PBuildRegistry, "Locale", "");
                m_CurrentSoftware = SoftwareType.PowerBuild;
            }
            else
            {
                currentLanguage = "it";
                m_CurrentSoftware = SoftwareType.alriTix_pelnoVia;
            }

            if (currentLanguage == null || currentLanguage == "")
            {
                if (CultureInfo.InstalledUICulture.Name == "it-IT")
                {
                    currentLanguage = "it";
                }
                else
                    currentLanguage = "";
            }

            // Only "it" is widened to a full culture name. Other registry values are returned
            // unchanged, and "" stays "".
            if (currentLanguage == "it")
            {
                realLocale = "it-IT";
            }
            else
                realLocale = currentLanguage;

            return realLocale;
        }

        public string CurrentLanguage
        {
            get { return m_CurrentLanguage; }
        }
        public string GetResourceString(string resName, string[] parms)
        {
            string resValue;
            resValue = GetResourceString(resName);
            return string.Format(resValue, parms);
        }
        /// <summary>
        /// datFileName is only used on the first call; after that the cache answers every request.
        /// A missing key throws KeyNotFoundException, which GetResourceString catches.
        /// </summary>
        private string GetResourceStringFromDat(string datFileName, string resName)
        {
            if (m_ResourceStrings == null)
            {
                m_ResourceStrings = new Dictionary<string, string>();

                StreamReader objReader = File.OpenText(datFileName);
                string line;

                while ((line = objReader.ReadLine()) != null)
                {
                    int index;
                    string first = string.Empty;

                    if (line.TrimStart(' ').Length > 0)
                    {
                        first = line.TrimStart(' ').Substring(0, 1);
                    }

                    // Lines starting with '[' or '#' are skipped, and so are blank lines and lines
                    // without '=', because IndexOf returns -1 for them.
                    if (first != "[" && first != "#")
                    {
                        line = line.TrimStart(' ');
                        index = line.IndexOf('=');
                        if (index > -1)
                        {
                            // Keys are stored upper-case, so lookups ignore case. A duplicate key
                            // keeps the last value read.
                            string key = line.Substring(0, index).ToUpper();
                            // Spaces around '=' are kept, so "A = b" stores the key "A " and the
                            // value " b".
                            string val = line.Substring(index + 1);

                            m_ResourceStrings[key] = val;
                        }
                    }
                }
                objReader.Close();
            }

            return m_ResourceStrings[resName.ToUpper()];
        }
        public string GetResourceString(string resName, bool returnEmpyStr = false)
        {
            string resourceText = "";

            if (XlsxFile == null)
            {
                try
                {
                    string locale;

                    // Uses only the part before '-', so "it-IT" reads Locale\it.dat. An empty
                    // language gives Locale\.dat, which falls back to en.dat if that file is
                    // missing.
                    int index = m_CurrentLanguage.IndexOf("-");
                    if (index > -1)
                    {
                        locale = m_CurrentLanguage.Substring(0, index);
                    }
                    else
                        locale = m_CurrentLanguage;

                    locale = m_CurrentFolder + @"\Locale\" + locale + ".dat";

                    if (!File.Exists(locale))
                    {
                        locale = m_CurrentFolder + @"\Locale\en.dat";

                    }
                    resourceText = this.GetResourceStringFromDat(locale, resName);
                }
                catch
                {
                }
                finally
                {
                    if (returnEmpyStr)
                    {
                        if (resourceText == "")
                        {
                            resourceText = string.Empty;
                        }
                    }
                    else
                    {
                        if (resourceText == "")
                        {
                            // Placeholder that shows the missing name and language, for example
                            // "?[Title_it-IT]?".
                            resourceText = "?[" + resName + "_" + m_CurrentLanguage + "]?";
                        }
                    }
                }
            }
            else
            {
                // The empty-string and placeholder handling does not apply on this branch; the
                // result comes straight from the spreadsheet.
                resourceText = XlsxFile.GetString(resName);
            }

            // Turns the two-character sequence backslash-n, as stored in resource text, into a
            // real newline, whichever source was used.
            resourceText = resourceText.Replace("\\n", "\n");
            return resourceText;
        }
        public Dictionary<string, string> GetXlsxStrings()
        {
            Dictionary<string, string> xlsxData = new Dictionary<string, string>();

            if (XlsxFile != null)
            {
                // Hands back the spreadsheet's own XlsxData property; with no spreadsheet, the
                // caller gets a new empty dictionary.
                xlsxData = XlsxFile.XlsxData;
            }

            return xlsxData;
        }
        public string GetXlsxPath()
        {
            // Needs the shared spreadsheet to exist; when it is null, this throws
            // NullReferenceException.
            return XlsxFile.XlsxPath;
        }
        public List<string> GetDwgLanguages()
        {
            List<string> dwgLanguagesList = new List<string>();

            // Tries LanguageName0 through LanguageName99 and keeps the values that are not empty,
            // in index order, so gaps in the numbering are allowed. Every missing name costs one
            // caught lookup failure.
            for (int i = 0; i < 100; i++)
            {
                string resName = "LanguageName" + i.ToString();
                string resValue = this.GetResourceString(resName, true);

                if (resValue != string.Empty)
                {
                    dwgLanguagesList.Add(resValue);
                }
            }

            return dwgLanguagesList;
        }

        public List<string> GetDwgLanguageLayers()
        {
            List<string> dwgLanguagesList = new List<string>();

            // Same probing as GetDwgLanguages but for LanguageLayer names. The two lists line up
            // by position only when both have the same indexes filled.
            for (int i = 0; i < 100; i++)
            {
                string resName = "LanguageLayer" + i.ToString();
                string resValue = this.GetResourceString(resName, true);

                if (resValue != string.Empty)
                {
                    dwgLanguagesList.Add(resValue);
                }
            }

            return dwgLanguagesList;
        }
    }
}
