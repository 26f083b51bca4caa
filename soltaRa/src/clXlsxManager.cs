using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using ExcelDataReader;
using System.Data;
using System.Linq;


namespace soltaRa
{
    /// <summary>
    /// Loads keys and texts from the "DwgExport" sheet for one language column plus a fallback
    /// column.
    /// </summary>
    class clXlsxManager
    {

        //un dizionario che conterrà le stringhe prese dall'lxls files
        Dictionary<string, string> m_XlsxData = new Dictionary<string, string>();

        //un dizionario che conterrà le stringhe di default prese dall'lxls files
        Dictionary<string, string> m_XlsxDataDefaults = new Dictionary<string, string>();

        //path del file
        string m_XlsxPath = "";

        /// <summary>
        /// costruttore
        /// </summary>
        /// <param name="filePath">path del file xlsx</param>
        /// <param name="languageColumn">indice di colonna della lingua desiderata</param>
        public clXlsxManager(string filePath, int languageColumn)
        {
            Boolean primaRiga = true;


            //Set up file as excel workbook
            using (var stream = File.Open(filePath, FileMode.Open, FileAccess.Read))
            {
                using (var reader = ExcelReaderFactory.CreateReader(stream))
                {

                    string key, language, languageDefaults;
                    m_XlsxPath = filePath;

                    do
                    {
                        // Only the sheet named "DwgExport" is read; other sheets are skipped.
                        if (reader.Name == "DwgExport")
                        {
                            try
                            {
                                while (reader.Read())
                                {

                                        // The first row read is a header; the flag is shared
                                        // across sheets, so only the very first row is skipped.
                                        if (!primaRiga)
                                        {

                                            key = reader.GetValue(0)?.ToString();

                                            language = reader.GetValue(languageColumn)?.ToString();
                                            // The fallback text is taken from the second to last
                                            // column of each row.
                                            languageDefaults = reader.GetValue(reader.FieldCount -2)?.ToString();

                                            //se la stringa della lingua non esiste metto stringa vuota
                                            if (language == null)
                                            {
                                                language = "";
                                            }

                                            // Rows without a key are ignored. For a duplicate key
                                            // the first row is kept and later ones are skipped.
                                            if (key != null && !m_XlsxData.ContainsKey(key))
                                            { 
                                                m_XlsxData.Add(key, language);
                                                m_XlsxDataDefaults.Add(key, languageDefaults);
                                            }
                                        }
                                        primaRiga = false;
                                }
                            }
                            catch (Exception e)
                            {
                                string s = e.Message;
                            }
                        }
                    } while (reader.NextResult());
                }
            }
        }

        /// <summary>
        ///  metodo per acquisire una stringa salvata nel file exel
        /// </summary>
        /// <param name="key">la chiave del campo</param>
        /// <returns></returns>
        public string GetString(string key)
        {
            // Returns the key itself when it is unknown, and the fallback text when the language
            // text is empty.
            string testo = key;

            if (m_XlsxData.Keys.Contains(key))
            {
                testo = m_XlsxData[key];

                if (testo == "")
                {
                    testo = m_XlsxDataDefaults[key];
                }
            }

            return testo;
        }

        //----------------------------------

        //dizionario per le stringhe di testo
        public Dictionary<string,string> XlsxData
        {
            get {
                return m_XlsxData;
            }
        }


        public string XlsxPath
        {
            get { return m_XlsxPath;  }
        }

        //----------------------------------
    }
}
