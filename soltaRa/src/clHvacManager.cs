/*
 * Turns a line-based text data file into a multi-sheet CAD drawing. It copies a template to the
 * output path, opens it in the SeldeVia application, and inserts blocks for an intro sheet, a
 * legend sheet, device schematic sheets and one sheet per listed typical block. loadDataFile fills
 * m_Prjd, m_AppServer, m_Devices and m_Tipics, and the sheet builders read only those objects. All
 * builders share m_currentX, m_currentY and m_sheetNumber, which setToNextSheet advances, so each
 * builder must run after the one before it to keep sheets on a grid and numbered in sequence.
 * Failures in creating or saving set m_errorResult, which callers read through errorResult.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using SeldeVia;

namespace soltaRa 
{
    /// <summary>
    /// The layout position and sheet number are set only in the constructor and only move forward
    /// afterwards, so a second exec call on the same instance continues from where the first one
    /// ended.
    /// </summary>
    public class clHvacManager
    {
        /// <summary>
        /// Stores the CAD application, the paths and the PDF helper, and places the layout cursor
        /// on sheet 1. It opens no file and draws nothing; exec must be called to produce output.
        /// </summary>
        public clHvacManager(SeldeVia.Application cadapp, clPdf objPdf, string basePath, string inHvac, string outDwg)
        {
            m_pcadApp = cadapp;

            m_exeFolder = basePath;

            m_outDrawing = outDwg;

            m_inDataFile = inHvac;

            // PDF
            m_objPdf = objPdf;

            // The template path is the base folder plus a fixed Blocchi subfolder, passed through
            // clUtility.Conver_BlocchiToCAD before use.
            m_templateDrawing = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\Blocchi\\HvacTemplate.dwg");

            // Sheet 1 sits at the base corner (16, 1995), and setToNextSheet moves on from here.
            m_currentX = m_baseX;
            m_currentY = m_baseY;

            // Sheet 1 is drawn without advancing; every later sheet is reached by calling
            // setToNextSheet first.
            m_sheetNumber = 1;
        }

        /// <summary>
        /// The steps must run in this order. The data must be loaded before sheets are laid out,
        /// the sheets must exist before setLanguage, and the language must be set before saving.
        /// The data file is deleted only at the end. Errors from creating or saving set
        /// m_errorResult; one from creating stops the run. True is always returned, so callers
        /// must check errorResult().
        /// </summary>
        public bool exec(FormProgress fp, int dwgVersion, int language)
        {
            // objUtil is used here only to fetch localized label text for the progress form.
            clUtility objUtil = new clUtility();

            fp.setProgress(1);
            fp.setLabel(objUtil.GetResourceString("DataLoad"));
            // This call is not inside a try block. A missing data file or a non-numeric width in
            // SCHEMI_TIPICI throws out of exec before any drawing exists, and the data file is
            // left in place.
            loadDataFile();

            fp.setProgress(2);
            fp.setLabel(objUtil.GetResourceString("MakeNewDrawing"));
            ceateNewDrawing();
            // Returning here skips every later step, including deleteDataFile, so the data file
            // stays on disk after a failed template copy or open.
            if (m_errorResult) { return true; }

            fp.setProgress(3);
            fp.setLabel(objUtil.GetResourceString("MakeIntro"));
            // The intro step uses sheet numbers 1 and 2. The device and typical sheets that follow
            // take their numbers from the shared m_sheetNumber.
            ceateIntroSheets();

            fp.setProgress(4);
            fp.setLabel(objUtil.GetResourceString("MakeScheme"));
            ceateSchSheets();

            fp.setProgress(5);
            // Typical sheets come last because only this builder writes "--" into the final title
            // block's following-sheet field.
            ceateSchTipicSheets();

            fp.setProgress(5);
            fp.setLabel(objUtil.GetResourceString("SetLanguage"));
            fp.setProgress(6);
            // Language is applied to the whole open document after all blocks are in, so text
            // inserted by every builder is covered.
            clUtility.setLanguage(m_doc, language);

            fp.setLabel(objUtil.GetResourceString("Saving"));
            fp.setProgress(6);
            // A save error is flagged in m_errorResult, but the run still goes on to delete the
            // data file.
            saveDrawing(dwgVersion);

            fp.setProgress(7);
            fp.setLabel(objUtil.GetResourceString("DeleteTempHvac"));
            // Errors raised by the delete are swallowed inside deleteDataFile.
            deleteDataFile();

            return true;
        }


        /// <summary>
        /// Spacing between sheet origins in drawing units: one step right is 450 and one row down
        /// is 330.
        /// </summary>
        private const double m_sheetsDistanceX = 450;
        private const double m_sheetsDistanceY = 330;

        /// <summary>
        /// Origin of sheet 1; every row after the first starts again at this X.
        /// </summary>
        private const double m_baseX = 16;
        private const double m_baseY = 1995;

        /// <summary>
        /// Origin of the sheet being drawn. Builders insert frames here and place device and title
        /// blocks at offsets from it.
        /// </summary>
        private double m_currentX;
        private double m_currentY;

        /// <summary>
        /// Number of the sheet at the cursor. It is written into NUMFOG, and the same number plus
        /// one goes into NUMFOGSEG.
        /// </summary>
        private int m_sheetNumber;

        private string m_exeFolder;
        private string m_outDrawing;
        private string m_inDataFile;
        private string m_templateDrawing;

        /// <summary>
        /// Holds every line read from the data file in order, section headers included. It is
        /// cleared at the start of each load.
        /// </summary>
        private List<string> m_dataLines = new List<string>();
        private List<clSheet> m_Sheets = new List<clSheet>();

        private SeldeVia.Application m_pcadApp;
        /// <summary>
        /// Null until ceateNewDrawing opens the copied template; every builder and saveDrawing work
        /// on it.
        /// </summary>
        private SeldeVia.Document m_doc;

        // 
        // Devices
        // 

        class clAPPSERVER
        {
            public string DWGC = "";
            public string SIGLATURA = "";
            public string SIGLATURA2 = "";
            public string SIGLATURA3 = "";

            public string POS = "";
            public string CODICE_CONTROLLORE = "";
        }
        /// <summary>
        /// A single instance filled by both .APPSERVER and .CONTROLLER sections, so a key seen in a
        /// later section overwrites the earlier value. DWGC names the block file placed on the
        /// first schematic sheet.
        /// </summary>
        private clAPPSERVER m_AppServer = new clAPPSERVER();

        class clDEVICE
        {
            /// <summary>
            /// Block file names taken from the DWG key and split on ';'. The array stays null when
            /// a device has no DWG line, and ceateSchSheets then inserts no symbol blocks for that
            /// device.
            /// </summary>
            public string[] BLOCKS;

            /// <summary>
            /// All string fields default to empty, so attributes for keys missing from the data
            /// file are written as empty text.
            /// </summary>
            public string SIGLATURA = "";
            public string SIGLATURA2 = "";
            public string SIGLATURA3 = "";

            public string IODESCRIPTION = "";

            public string SENSORE_CODE = "";
            public string SENSORE_TYPE_1 = "";
            public string SENSORE_TYPE_2 = "";
            public string SENSORE_TYPE_3 = "";

            public string INSTALL = "";

            public string VALVOLA_CODE = "";
            public string VALVOLA_TYPE = "";
            public string VALVOLA_VIE = "";
            public string VALVOLA_PORTATA = "";
            public string VALVOLA_DN = "";

            public string ATTUATORE_CODE = "";
            public string ATTUATORE_TYPE = "";
            public string ATTUATORE_VOLTAGGIO = "";

            public string MISURA_CODE = "";
            public string FLUIDO = "";
            public string DIMENSIONI = "";

            public string TUBI = "";
            public string COMANDO = "";
            public string FANCOIL_CODE = "";
            public string RELAYS_PACK = "";
            public string SENSORE = "";
            public string IO_AIA = "";
            public string IO_AIP = "";
            public string IO_DI = "";
            public string IO_AO = "";
            public string IO_DO = "";
            public string IO_PL = "";

            public string PORTATA = "";

            public string IO_AIA_A = "";
            public string IO_AIA_B = "";
        }

        /// <summary>
        /// One entry per .DEVICE ... .END DEVICE pair, kept in file order; that order decides each
        /// device's sheet and slot.
        /// </summary>
        private List<clDEVICE> m_Devices = new List<clDEVICE>();

        class clPRJD
        {
            /// <summary>
            /// NOME_FILE comes from the output path, not from the data file. All other fields come
            /// from keys in the .PRJD section.
            /// </summary>
            public string NOME_FILE = "";
            public string NOME_PROGETTO = "";
            public string RIF_PROGETTO = "";
            public string CLIENTE = "";
            public string CLIENTE2 = "";
            public string DATA_CREAZIONE = "";
            public string TENSIONE = "";
            public string TERRA = "";
            public string FREQUENZA = "";
            public string COMMITTENTE = "";
            public string COMMITTENTE2 = "";
            public string COMMITTENTE3 = "";
            public string COMMESSA = "";
            public string COMMESSA2 = "";
            public string COMMESSA3 = "";
            public string NOME_PROGETTO2 = "";
            public string IMPIANTO_MONTE = "";
            public string IMPIANTO_MONTE2 = "";
            public string IN_SBARRE = "";
            public string ICC_SBARRE = "";
            public string CARPENTERIA = "";
            public string CLASSE_ISOLAMENTO = "";
            public string IP = "";
            public string PROGETTO = "";
            public string ARCHIVIO = "";
            public string DISEGNATORE = "";
            public string REVISIONE = "";
            public string TAVOLA = "";
            public string INTESTAZIONE = "";
            public string INTESTAZIONE2 = "";
            public string INTESTAZIONE3 = "";
            public string INTESTAZIONE4 = "";
        }
        private clPRJD m_Prjd = new clPRJD();

        /// <summary>
        /// Increments the sheet number and moves the cursor to that sheet's origin. Row 1 holds
        /// sheets 1 and 2, and later rows hold five sheets each: sheet 3 starts row 2, and sheets
        /// 8, 13, 18 and so on start the following rows. Example: sheet 3 is at (16, 1665), sheet 4
        /// at (466, 1665), sheet 7 at (1816, 1665) and sheet 8 at (16, 1335).
        /// </summary>
        private bool setToNextSheet(bool isIntroSheet)
        {
            m_sheetNumber += 1;

            // Change line
            if ((m_sheetNumber == 2) & isIntroSheet)
            {
                m_currentX += m_sheetsDistanceX;
            }
            else
            {
                // Sheet 3 always opens the second row, whatever the flag, so the schematics start
                // on a fresh row below the two intro sheets.
                if (m_sheetNumber == 3)
                {
                    m_currentX = m_baseX;
                    m_currentY -= m_sheetsDistanceY;
                }
                else
                {
                    // Only sheets 8, 13, 18 and so on give (n - 2) % 5 == 1 here. The > 5 guard
                    // keeps sheet 3, which also passes the modulo test, out of this branch, since
                    // the branch above already handles it.
                    if ((m_sheetNumber > 5) & ((m_sheetNumber - 2) % 5 == 1))
                    {
                        m_currentX = m_baseX;
                        m_currentY -= m_sheetsDistanceY;
                    }
                    else
                    {
                        m_currentX += m_sheetsDistanceX;
                    }
                }
            }

            // Always returns true; callers ignore the result.
            return true;
        }

        /// <summary>
        /// Removes the input data file after the drawing is saved. File.Delete does not throw for a
        /// missing file, and any other exception from it is caught and dropped, so exec always
        /// proceeds and reports nothing from this step.
        /// </summary>
        private bool deleteDataFile()
        {
            try
            {

                File.Delete(m_inDataFile);

            }
            catch
            {

            }

            return true;
        }

        /// <summary>
        /// Typical blocks read from SCHEMI_TIPICI lines. Each entry yields one extra sheet in
        /// ceateSchTipicSheets, in list order.
        /// </summary>
        private List<clTipicBlk> m_Tipics = new List<clTipicBlk>();
        class clTipicBlk
        {
            public string BlockName = "";
            public int BlkWidth;
            public int BlkHeight;
        }

        /// <summary>
        /// Reads the data file line by line as UTF-8 and routes each key=value line according to
        /// the current section. Section headers switch three flags, so at most one of device, app
        /// server and project parsing is active at a time. Keys are matched exactly and
        /// case-sensitively against the text before the first '='. The rest of the line is the
        /// value, so values may themselves contain '='. Unknown keys are ignored, and a repeated
        /// key keeps its last value.
        /// </summary>
        private bool loadDataFile()
        {
            string line;
            int i;
            string key, stringValue;

            bool devParams = false;
            bool appParams = false;
            bool prjdParams = false;

            // A starting object, so obj is never null. If .END DEVICE appears before any .DEVICE
            // line, this empty object is what gets added to m_Devices.
            clDEVICE obj = new clDEVICE();

            // Only the raw-line list is cleared. m_Devices and m_Tipics keep entries from any
            // earlier load, so a second call appends to them.
            m_dataLines.Clear();

            // Set before reading, so the file name is in place even when the data file has no
            // .PRJD section.
            m_Prjd.NOME_FILE = Path.GetFileName(m_outDrawing);

            string[] arr;

            // StreamReader throws if the file is missing, and that exception leaves both this
            // method and exec.
            StreamReader objReader = new StreamReader(m_inDataFile, Encoding.UTF8);
            // Peek returns -1 at end of stream, so ReadLine inside the loop never returns null.
            while (objReader.Peek() >= 0)
            {
                line = objReader.ReadLine();

                // The project header must be exactly ".PRJD" with nothing after it, because the
                // length must be 5.
                if (line.Length == 5 && line.Substring(0, 5) == ".PRJD")
                {
                    devParams = false;
                    appParams = false;

                    prjdParams = true;
                }

                // Length > 8 means a line holding only ".MACHINE" does not match; some text must
                // follow it. A match only turns all parsing off, so keys in that section are
                // skipped.
                if (line.Length > 8 && line.Substring(0, 8) == ".MACHINE")
                {
                    devParams = false;
                    appParams = false;

                    prjdParams = false;
                }

                // The same length rule applies, so the line must be longer than ".DEVICE" itself.
                // Creating a new object here drops any earlier device whose section had no closing
                // ".END DEVICE" line.
                if (line.Length > 7 && line.Substring(0, 7) == ".DEVICE")
                {
                    obj = new clDEVICE();

                    devParams = true;
                    prjdParams = false;
                    appParams = false;
                }
                // A device is stored only here. The next .DEVICE line replaces obj with a fresh
                // object rather than editing the one already in the list.
                if (line.Length > 10 && line.Substring(0, 11) == ".END DEVICE")
                {
                    m_Devices.Add(obj);

                    devParams = false;
                    appParams = false;
                }

                // Both headers feed the same m_AppServer. Because && binds tighter than ||, each
                // side is its own length-and-prefix test.
                if (line.Length > 9 && line.Substring(0, 10) == ".APPSERVER" || line.Length > 10 && line.Substring(0, 11) == ".CONTROLLER")
                {
                    devParams = false;
                    prjdParams = false;

                    appParams = true;
                }

                // This check runs in every section. The value is split on ';' and each entry on
                // ':', and only entries with exactly three parts are kept. For example,
                // "NAME:420:297" adds one block while "NAME:420" is skipped. int.Parse throws on a
                // non-numeric second part, which ends the load.
                if (line.Length > 14 && line.Substring(0, 14) == "SCHEMI_TIPICI=")
                {
                    string[] sTipic = line.Substring(14).Split(';');

                    foreach (string tp in sTipic)
                    {
                        clTipicBlk objTipic = new clTipicBlk();

                        arr = tp.Split(new Char[] { ':' });

                        if (arr.Count() == 3)
                        {
                            objTipic.BlockName = arr[0];
                            objTipic.BlkWidth = int.Parse(arr[1]);
                            objTipic.BlkHeight = int.Parse(arr[1]);

                            m_Tipics.Add(objTipic);
                        }
                    }
                }

                // Header lines pass through these tests too; without an '=' they are skipped.
                if (devParams)
                {
                    i = line.IndexOf('=');
                    if (i > -1)
                    {
                        key = line.Substring(0, i);
                        stringValue = line.Substring(i + 1);

                        switch (key)
                        {
                            case "DWG":
                                // Split keeps empty entries, so a trailing ';' yields an empty
                                // name. ceateSchSheets resolves that to a bare ".dwg" path and
                                // reports it as missing when no such file exists.
                                obj.BLOCKS = stringValue.Split(';');
                                break;

                            case "SIGLATURA":
                                obj.SIGLATURA = stringValue;
                                break;

                            case "SIGLATURA2":
                                obj.SIGLATURA2 = stringValue;
                                break;

                            case "SIGLATURA3":
                                obj.SIGLATURA3 = stringValue;
                                break;

                            // IO

                            case "IODESCRIPTION":
                                obj.IODESCRIPTION = stringValue;
                                break;

                            // SENSORE

                            case "SENSORE_CODE":
                                obj.SENSORE_CODE = stringValue;
                                break;

                            case "SENSORE_TYPE_1":
                                obj.SENSORE_TYPE_1 = stringValue;
                                break;

                            case "SENSORE_TYPE_2":
                                obj.SENSORE_TYPE_2 = stringValue;
                                break;

                            case "SENSORE_TYPE_3":
                                obj.SENSORE_TYPE_3 = stringValue;
                                break;

                            // INSTALLAZIONE

                            case "INSTALL":
                                obj.INSTALL = stringValue;
                                break;

                            // VALVOLA

                            case "VALVOLA_CODE":
                                obj.VALVOLA_CODE = stringValue;
                                break;

                            case "VALVOLA_TYPE":
                                obj.VALVOLA_TYPE = stringValue;
                                break;

                            case "VALVOLA_VIE":
                                obj.VALVOLA_VIE = stringValue;
                                break;

                            case "VALVOLA_DN":
                                obj.VALVOLA_DN = stringValue;
                                break;

                            // ATTUATORE

                            case "ATTUATORE_CODE":
                                obj.ATTUATORE_CODE = stringValue;
                                break;

                            case "VALVOLA_PORTATA":
                                obj.VALVOLA_PORTATA = stringValue;
                                break;

                            case "ATTUATORE_TYPE":
                                obj.ATTUATORE_TYPE = stringValue;
                                break;

                            // MISURA

                            case "MISURA_CODE":
                                obj.MISURA_CODE = stringValue;
                                break;

                            case "FLUIDO":
                                obj.FLUIDO = stringValue;
                                break;

                            case "PORTATA":
                                obj.PORTATA = stringValue;
                                break;

                            case "DIMENSIONI":
                                obj.DIMENSIONI = stringValue;
                                break;

                            case "ATTUATORE_VOLTAGGIO":
                                obj.ATTUATORE_VOLTAGGIO = stringValue;
                                break;

                            // FAN 

                            case "TUBI":
                                obj.TUBI = stringValue;
                                break;

                            case "COMANDO":
                                obj.COMANDO = stringValue;
                                break;

                            case "FANCOIL_CODE":
                                obj.FANCOIL_CODE = stringValue;
                                break;

                            case "RELAYS_PACK":
                                obj.RELAYS_PACK = stringValue;
                                break;

                            case "SENSORE":
                                obj.SENSORE = stringValue;
                                break;

                            case "IO_AIA":
                                obj.IO_AIA = stringValue;
                                break;

                            case "IO_AIP":
                                obj.IO_AIP = stringValue;
                                break;

                            case "IO_DI":
                                obj.IO_DI = stringValue;
                                break;

                            case "IO_AO":
                                obj.IO_AO = stringValue;
                                break;

                            case "IO_DO":
                                obj.IO_DO = stringValue;
                                break;

                            case "IO_PL":
                                obj.IO_PL = stringValue;
                                break;


                            // SWITCH 

                            case "IO_AIA_A":
                                obj.IO_AIA_A = stringValue;
                                break;

                            case "IO_AIA_B":
                                obj.IO_AIA_B = stringValue;
                                break;
                        }
                    }
                }

                // Same pair rule as for device keys. Fields that are never set stay empty, and
                // they reach the drawing only when DWGC names an existing block file.
                if (appParams)
                {
                    i = line.IndexOf('=');
                    if (i > -1)
                    {
                        key = line.Substring(0, i);
                        stringValue = line.Substring(i + 1);

                        switch (key)
                        {
                            case "DWGC":
                                m_AppServer.DWGC = stringValue;
                                break;

                            case "SIGLATURA":
                                m_AppServer.SIGLATURA = stringValue;
                                break;

                            case "SIGLATURA2":
                                m_AppServer.SIGLATURA2 = stringValue;
                                break;

                            case "SIGLATURA3":
                                m_AppServer.SIGLATURA3 = stringValue;
                                break;

                            case "POS":
                                m_AppServer.POS = stringValue;
                                break;

                            case "CODICE_CONTROLLORE":
                                m_AppServer.CODICE_CONTROLLORE = stringValue;
                                break;
                        }
                    }
                }

                // PROJECT

                if (prjdParams)
                {
                    // Project values end up in blocks only through compileProjectInfos and
                    // compileSheetInfos, both of which skip empty fields.
                    i = line.IndexOf('=');
                    if (i > -1)
                    {
                        key = line.Substring(0, i);
                        stringValue = line.Substring(i + 1);

                        switch (key)
                        {
                            case "NOME_PROGETTO":
                                m_Prjd.NOME_PROGETTO = stringValue;
                                break;

                            case "RIF_PROGETTO":
                                m_Prjd.RIF_PROGETTO = stringValue;
                                break;

                            case "CLIENTE":
                                m_Prjd.CLIENTE = stringValue;
                                break;

                            case "CLIENTE2":
                                m_Prjd.CLIENTE2 = stringValue;
                                break;

                            case "DATA_CREAZIONE":
                                m_Prjd.DATA_CREAZIONE = stringValue;
                                break;

                            case "TENSIONE":
                                m_Prjd.TENSIONE = stringValue;
                                break;

                            case "TERRA":
                                m_Prjd.TERRA = stringValue;
                                break;

                            case "FREQUENZA":
                                m_Prjd.FREQUENZA = stringValue;
                                break;

                            case "COMMITTENTE":
                                m_Prjd.COMMITTENTE = stringValue;
                                break;

                            case "COMMITTENTE2":
                                m_Prjd.COMMITTENTE2 = stringValue;
                                break;

                            case "COMMITTENTE3":
                                m_Prjd.COMMITTENTE3 = stringValue;
                                break;

                            case "COMMESSA":
                                m_Prjd.COMMESSA = stringValue;
                                break;

                            case "COMMESSA2":
                                m_Prjd.COMMESSA2 = stringValue;
                                break;

                            case "COMMESSA3":
                                m_Prjd.COMMESSA3 = stringValue;
                                break;

                            case "NOME_PROGETTO2":
                                m_Prjd.NOME_PROGETTO2 = stringValue;
                                break;

                            case "IMPIANTO_MONTE":
                                m_Prjd.IMPIANTO_MONTE = stringValue;
                                break;

                            case "IMPIANTO_MONTE2":
                                m_Prjd.IMPIANTO_MONTE2 = stringValue;
                                break;

                            case "IN_SBARRE":
                                m_Prjd.IN_SBARRE = stringValue;
                                break;

                            case "ICC_SBARRE":
                                m_Prjd.ICC_SBARRE = stringValue;
                                break;

                            case "CARPENTERIA":
                                m_Prjd.CARPENTERIA = stringValue;
                                break;

                            case "CLASSE_ISOLAMENTO":
                                m_Prjd.CLASSE_ISOLAMENTO = stringValue;
                                break;


                            case "IP":
                                m_Prjd.IP = stringValue;
                                break;


                            case "PROGETTO":
                                m_Prjd.PROGETTO = stringValue;
                                break;

                            case "ARCHIVIO":
                                m_Prjd.ARCHIVIO = stringValue;
                                break;

                            case "DISEGNATORE":
                                m_Prjd.DISEGNATORE = stringValue;
                                break;

                            case "REVISIONE":
                                m_Prjd.REVISIONE = stringValue;
                                break;

                            case "TAVOLA":
                                m_Prjd.TAVOLA = stringValue;
                                break;

                            // The data file key carries a 1 and the field does not; both
                            // title-block helpers write the value back under the INTESTAZIONE1
                            // tag.
                            case "INTESTAZIONE1":
                                m_Prjd.INTESTAZIONE = stringValue;
                                break;

                            case "INTESTAZIONE2":
                                m_Prjd.INTESTAZIONE2 = stringValue;
                                break;

                            case "INTESTAZIONE3":
                                m_Prjd.INTESTAZIONE3 = stringValue;
                                break;

                            case "INTESTAZIONE4":
                                m_Prjd.INTESTAZIONE4 = stringValue;
                                break;
                        }
                    }
                }

                // Add all lines to list
                m_dataLines.Add(line);
            }
            // Reading ends here; the parsed objects are the only input the sheet builders use.
            objReader.Close();

            // Always returns true; exec does not check the result.
            return true;

        }

        /// <summary>
        /// Overwrites any file at the output path with the template, opens that copy as m_doc, and
        /// then records the document type through saveDocumentType. If the copy fails, nothing is
        /// opened and m_doc stays null.
        /// </summary>
        private bool ceateNewDrawing()
        {
            clUtility objUtil = new clUtility();

            try
            {
                // The true flag replaces an existing output file; without it, a rerun to the same
                // path would throw and set m_errorResult.
                File.Copy(m_templateDrawing, m_outDrawing, true);

                m_doc = m_pcadApp.Documents.Open(m_outDrawing);

                objUtil.saveDocumentType(m_pcadApp, SheetManagerType.Hvac);
            }
            catch (Exception ex)
            {
                // The error is reported and flagged, and exec stops on it.
                MessageBox.Show("CreateNewDrawing : " + ex.Message);
                m_errorResult = true;
            }

            // Always returns true; the outcome is carried only by m_errorResult.
            return true;
        }

        /// <summary>
        /// Set by ceateNewDrawing or saveDrawing on failure and never cleared, so it stays true for
        /// the life of the instance.
        /// </summary>
        private bool m_errorResult;
        /// <summary>
        /// Zooms to all content so the saved view shows every sheet, then saves to the output path
        /// in the format given by dwgVersion. That int is cast straight to SeldeVia.FileVersions,
        /// so the caller must pass a value of that enumeration.
        /// </summary>
        private bool saveDrawing(int dwgVersion)
        {
            try
            {
                m_doc.ActiveViewport.ZoomExtents();
                m_doc.SaveAs(m_outDrawing, (SeldeVia.FileVersions)dwgVersion);

            }
            catch (Exception ex)
            {
                // Unlike the message in ceateNewDrawing, this one carries no prefix naming the
                // step.
                MessageBox.Show(ex.Message);
                m_errorResult = true;
            }

            return true;
        }

        /// <summary>
        /// Copies project data into the attributes of the project-info block. Each field is written
        /// only when non-empty, so blank fields leave the block's own default text. Attribute tags
        /// differ from field names; for example, TERRA goes to NEUTRO and NOME_PROGETTO goes to
        /// IMPIANTO.
        /// </summary>
        private void compileProjectInfos(BlockInsert blk)
        {
            clUtility objUtil = new clUtility();

            if (m_Prjd.NOME_PROGETTO != "")
            {
                objUtil.setAttributeInBlock(blk, "IMPIANTO", m_Prjd.NOME_PROGETTO);
            }

            if (m_Prjd.RIF_PROGETTO != "")
            {
                // The PROGETTO tag is written here from RIF_PROGETTO and again further down from
                // m_Prjd.PROGETTO. When both fields are set, the PROGETTO field's write comes
                // last.
                objUtil.setAttributeInBlock(blk, "PROGETTO", m_Prjd.RIF_PROGETTO);

            }

            if (m_Prjd.CLIENTE != "")
            {
                objUtil.setAttributeInBlock(blk, "CLIENTE1", m_Prjd.CLIENTE);
            }

            if (m_Prjd.CLIENTE2 != "")
            {
                objUtil.setAttributeInBlock(blk, "CLIENTE2", m_Prjd.CLIENTE2);
            }

            if (m_Prjd.DATA_CREAZIONE != "")
            {
                objUtil.setAttributeInBlock(blk, "DATA", m_Prjd.DATA_CREAZIONE);
            }

            if (m_Prjd.TENSIONE != "")
            {
                objUtil.setAttributeInBlock(blk, "TENSIONE", m_Prjd.TENSIONE);
            }

            if (m_Prjd.TERRA != "")
            {
                objUtil.setAttributeInBlock(blk, "NEUTRO", m_Prjd.TERRA);
            }

            if (m_Prjd.FREQUENZA != "")
            {
                objUtil.setAttributeInBlock(blk, "FREQUENZA", m_Prjd.FREQUENZA);
            }

            if (m_Prjd.COMMITTENTE != "")
            {
                objUtil.setAttributeInBlock(blk, "COMMITTENTE1", m_Prjd.COMMITTENTE);
            }

            if (m_Prjd.COMMITTENTE2 != "")
            {
                objUtil.setAttributeInBlock(blk, "COMMITTENTE2", m_Prjd.COMMITTENTE2);
            }

            if (m_Prjd.COMMITTENTE3 != "")
            {
                objUtil.setAttributeInBlock(blk, "COMMITTENTE3", m_Prjd.COMMITTENTE3);
            }

            if (m_Prjd.COMMESSA != "")
            {
                objUtil.setAttributeInBlock(blk, "COMMESSA1", m_Prjd.COMMESSA);
            }

            if (m_Prjd.COMMESSA2 != "")
            {
                objUtil.setAttributeInBlock(blk, "COMMESSA2", m_Prjd.COMMESSA2);
            }

            if (m_Prjd.COMMESSA3 != "")
            {
                objUtil.setAttributeInBlock(blk, "COMMESSA3", m_Prjd.COMMESSA3);
            }

            if (m_Prjd.NOME_PROGETTO2 != "")
            {
                objUtil.setAttributeInBlock(blk, "IMPIANTO2", m_Prjd.NOME_PROGETTO2);
            }

            if (m_Prjd.IMPIANTO_MONTE != "")
            {
                objUtil.setAttributeInBlock(blk, "Q_IMP_MONTE1", m_Prjd.IMPIANTO_MONTE);
            }

            if (m_Prjd.IMPIANTO_MONTE2 != "")
            {
                objUtil.setAttributeInBlock(blk, "Q_IMP_MONTE2", m_Prjd.IMPIANTO_MONTE2);
            }

            if (m_Prjd.IN_SBARRE != "")
            {
                objUtil.setAttributeInBlock(blk, "SB_IN", m_Prjd.IN_SBARRE);
            }

            if (m_Prjd.ICC_SBARRE != "")
            {
                objUtil.setAttributeInBlock(blk, "SB_ICC", m_Prjd.ICC_SBARRE);
            }

            if (m_Prjd.CARPENTERIA != "")
            {
                objUtil.setAttributeInBlock(blk, "Q_CARPENTERIA", m_Prjd.CARPENTERIA);
            }

            if (m_Prjd.CLASSE_ISOLAMENTO != "")
            {
                objUtil.setAttributeInBlock(blk, "Q_ISOL", m_Prjd.CLASSE_ISOLAMENTO);
            }

            if (m_Prjd.IP != "")
            {
                objUtil.setAttributeInBlock(blk, "Q_IP", m_Prjd.IP);
            }

            if (m_Prjd.PROGETTO != "")
            {
                objUtil.setAttributeInBlock(blk, "PROGETTO", m_Prjd.PROGETTO);
            }

            if (m_Prjd.ARCHIVIO != "")
            {
                objUtil.setAttributeInBlock(blk, "ARCHIVIO", m_Prjd.ARCHIVIO);
            }

            if (m_Prjd.DISEGNATORE != "")
            {
                objUtil.setAttributeInBlock(blk, "DISEGNATORE", m_Prjd.DISEGNATORE);
            }

            if (m_Prjd.REVISIONE != "")
            {
                objUtil.setAttributeInBlock(blk, "REVISIONE", m_Prjd.REVISIONE);
            }

            if (m_Prjd.TAVOLA != "")
            {
                objUtil.setAttributeInBlock(blk, "TAVOLA", m_Prjd.TAVOLA);
            }

            if (m_Prjd.INTESTAZIONE != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            }

            if (m_Prjd.INTESTAZIONE2 != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            }

            if (m_Prjd.INTESTAZIONE3 != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            }

            if (m_Prjd.INTESTAZIONE4 != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
            }
        }

        /// <summary>
        /// Fills a title block with the file name and the subset of project fields shown on every
        /// sheet, skipping empty ones. Callers set NUMFOG and NUMFOGSEG before calling it.
        /// </summary>
        private void compileSheetInfos(BlockInsert blk)
        {
            clUtility objUtil = new clUtility();

            if (m_Prjd.NOME_FILE != "")
            {
                // loadDataFile fills NOME_FILE from the output path with Path.GetFileName, so this
                // tag is written on every sheet unless the path ends in a separator.
                objUtil.setAttributeInBlock(blk, "FILE", m_Prjd.NOME_FILE);
            }

            if (m_Prjd.PROGETTO != "")
            {
                objUtil.setAttributeInBlock(blk, "PROGETTO", m_Prjd.PROGETTO);
            }

            if (m_Prjd.ARCHIVIO != "")
            {
                objUtil.setAttributeInBlock(blk, "ARCHIVIO", m_Prjd.ARCHIVIO);
            }

            if (m_Prjd.DATA_CREAZIONE != "")
            {
                objUtil.setAttributeInBlock(blk, "DATA", m_Prjd.DATA_CREAZIONE);
            }

            if (m_Prjd.DISEGNATORE != "")
            {
                objUtil.setAttributeInBlock(blk, "DISEGNATORE", m_Prjd.DISEGNATORE);
            }

            if (m_Prjd.CLIENTE != "")
            {
                objUtil.setAttributeInBlock(blk, "CLIENTE1", m_Prjd.CLIENTE);
            }

            if (m_Prjd.CLIENTE2 != "")
            {
                objUtil.setAttributeInBlock(blk, "CLIENTE2", m_Prjd.CLIENTE2);
            }

            if (m_Prjd.INTESTAZIONE != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            }

            if (m_Prjd.INTESTAZIONE2 != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            }

            if (m_Prjd.INTESTAZIONE3 != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            }

            if (m_Prjd.INTESTAZIONE4 != "")
            {
                objUtil.setAttributeInBlock(blk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
            }

            if (m_Prjd.NOME_PROGETTO != "")
            {
                objUtil.setAttributeInBlock(blk, "IMPIANTO", m_Prjd.NOME_PROGETTO);
            }

            if (m_Prjd.NOME_PROGETTO2 != "")
            {
                objUtil.setAttributeInBlock(blk, "IMPIANTO2", m_Prjd.NOME_PROGETTO2);
            }

            if (m_Prjd.TAVOLA != "")
            {
                objUtil.setAttributeInBlock(blk, "TAVOLA", m_Prjd.TAVOLA);
            }
        }

        /// <summary>
        /// Draws sheets 1 and 2 at the cursor. Sheet 1 gets the heading frame, a project-info block
        /// and a title block; sheet 2 gets the legend frame and a title block. The small blocks go
        /// 16 left of and 305 below the sheet origin, so on sheet 1 at (16, 1995) they sit at (0,
        /// 1690).
        /// </summary>
        private bool ceateIntroSheets()
        {
            SeldeVia.BlockInsert objBlockInfo;
            SeldeVia.Point objPoint;

            string blockName = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_INTESTAZIONE.dwg");
            string blockName2 = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_LEGENDA_HVAC.dwg");

            string blockName3 = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_PROG_hvac.dwg");
            string blockName4 = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_tav_hvac.dwg");

            clUtility objUtil = new clUtility();

            // 1) FG_INTESTAZIONE
            objPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName, 1, 1, 1, 0);

            objPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);
            // The project-info block and the title block below it share this one insertion point.
            objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName3, 1, 1, 1, 0);
            compileProjectInfos(objBlockInfo);

            objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName4, 1, 1, 1, 0);
            // NUMFOGSEG holds the following sheet's number, so sheet 1 shows 1 and 2.
            objUtil.setAttributeInBlock(objBlockInfo, "NUMFOG", m_sheetNumber.ToString());
            objUtil.setAttributeInBlock(objBlockInfo, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
            compileSheetInfos(objBlockInfo);

            // Moves to sheet 2, one step right on the first row at (466, 1995).
            setToNextSheet(true);

            // 2) FG_LEGENDA_HVAC
            objPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName2, 1, 1, 1, 0);

            objPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);
            objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName4, 1, 1, 1, 0);
            // Sheet 2 shows 2 and 3; number 3 goes to the first schematic sheet, which
            // setToNextSheet places at the start of row 2.
            objUtil.setAttributeInBlock(objBlockInfo, "NUMFOG", m_sheetNumber.ToString());
            objUtil.setAttributeInBlock(objBlockInfo, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
            compileSheetInfos(objBlockInfo);

            return true;
        }

        /// <summary>
        /// Places devices in file order, nine per sheet, each with its symbol blocks and an
        /// attribute text block. A new sheet starts before the first device and whenever the slot
        /// counter exceeds 9, and the app server block is added only to the first of these sheets.
        /// With no devices the loop never runs and no schematic sheet is made.
        /// </summary>
        private bool ceateSchSheets()
        {
            string basePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");

            string blockName = basePath + "FG_HVAC.dwg";
            string blockName2 = basePath + "ATT_tav_hvac.dwg";
            string bkkName = "";

            SeldeVia.BlockInsert objBlockInfo;
            SeldeVia.Point objPoint;

            // cnt is the 1-based slot of the device about to be placed. It is reset to 1 on each
            // new sheet and incremented after each device.
            int cnt = 1;

            double oX = 0;
            double oY = 0;

            bool firstSheet = true;
            // True until the first schematic sheet has been drawn, then false for good, so the app
            // server block appears once.
            bool appServerdone = true;

            clUtility objUtil = new clUtility();

            foreach (clDEVICE objDevice in m_Devices)
            {
                // cnt starts each sheet at 1 and rises once per device, so it reaches 10 after
                // nine devices. Devices 1 to 9 therefore go on the first sheet, and device 10
                // opens the next.
                if ((cnt > 9 & cnt <= m_Devices.Count) | firstSheet)
                {
                    setToNextSheet(false);

                    objPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                    objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName, 1, 1, 1, 0);

                    if (appServerdone)
                    {
                        // An empty DWGC means no app server block. A named file that does not
                        // exist shows an error, and drawing continues.
                        if (!string.IsNullOrEmpty(m_AppServer.DWGC))
                        {
                            bkkName = basePath + m_AppServer.DWGC + ".dwg";

                            if (System.IO.File.Exists(bkkName))
                            {
                                // Placed at the sheet origin, at the same point as the frame.
                                objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, bkkName, 1, 1, 1, 0);

                                objUtil.setAttributeInBlock(objBlockInfo, "DESCRIZIONE1", m_AppServer.SIGLATURA);
                                objUtil.setAttributeInBlock(objBlockInfo, "DESCRIZIONE2", m_AppServer.SIGLATURA2);
                                objUtil.setAttributeInBlock(objBlockInfo, "DESCRIZIONE3", m_AppServer.SIGLATURA3);

                                objUtil.setAttributeInBlock(objBlockInfo, "CONTROLLER_CODE", m_AppServer.CODICE_CONTROLLORE);
                                objUtil.setAttributeInBlock(objBlockInfo, "CONTROLLER_POS", m_AppServer.POS);
                            }
                            else
                            {
                                MessageBox.Show(objUtil.GetResourceString("ErrorInsertIn", new string[] { bkkName }));
                            }
                        }

                        // Cleared even when no block was inserted, so later sheets never retry it.
                        appServerdone = false;
                    }

                    // The first device slot is 104 right of and 25 below the sheet origin. At 36
                    // per slot, slot 9 lands at an X offset of 104 + 8 × 36 = 392.
                    oX = m_currentX + 104;
                    oY = m_currentY - 25;

                    // The title block uses the same 16 left, 305 below offset as on the intro
                    // sheets.
                    objPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);
                    objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName2, 1, 1, 1, 0);
                    objUtil.setAttributeInBlock(objBlockInfo, "NUMFOG", m_sheetNumber.ToString());
                    objUtil.setAttributeInBlock(objBlockInfo, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                    compileSheetInfos(objBlockInfo);


                    // Reset after the sheet is drawn, so the device about to be placed takes slot
                    // 1.
                    cnt = 1;

                    firstSheet = false;
                }

                // All of a device's symbol blocks are inserted at this same point, one on top of
                // another.
                objPoint = m_pcadApp.Library.CreatePoint(oX, oY);

                // Insert blocks
                if (objDevice.BLOCKS != null)
                {
                    foreach (string blk in objDevice.BLOCKS)
                    {
                        bkkName = basePath + blk + ".dwg";

                        // A missing block file is reported in its own message box and skipped; the
                        // run is neither stopped nor flagged.
                        if (System.IO.File.Exists(bkkName))
                        {
                            objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, bkkName, 1, 1, 1, 0);

                        }
                        else
                        {
                            MessageBox.Show(objUtil.GetResourceString("ErrorInsertIn", new string[] { bkkName }));
                        }

                    }
                }

                // Content block
                bkkName = basePath + "TESTI_ATTRIBUTI.DWG";
                // The text block sits 18 left and 97 below the device point. The first slot on
                // sheet 3 is (120, 1640), which puts its text block at (102, 1543).
                objPoint = m_pcadApp.Library.CreatePoint(oX - 18, oY - 97);

                // Checked once per device, so a missing text block raises one message for each
                // device.
                if (System.IO.File.Exists(bkkName))
                {
                    objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, bkkName, 1, 1, 1, 0);

                    // SIGLATURA
                    objUtil.setAttributeInBlock(objBlockInfo, "DESCRIZIONE1", objDevice.SIGLATURA);
                    objUtil.setAttributeInBlock(objBlockInfo, "DESCRIZIONE2", objDevice.SIGLATURA2);
                    objUtil.setAttributeInBlock(objBlockInfo, "DESCRIZIONE3", objDevice.SIGLATURA3);

                    // IO
                    objUtil.setAttributeInBlock(objBlockInfo, "BUS-IO", objDevice.IODESCRIPTION);

                    // SENSORE 
                    objUtil.setAttributeInBlock(objBlockInfo, "SENS_COD", objDevice.SENSORE_CODE);
                    objUtil.setAttributeInBlock(objBlockInfo, "SENS_TIPO1", objDevice.SENSORE_TYPE_1);
                    objUtil.setAttributeInBlock(objBlockInfo, "SENS_TIPO2", objDevice.SENSORE_TYPE_2);
                    objUtil.setAttributeInBlock(objBlockInfo, "SENS_TIPO3", objDevice.SENSORE_TYPE_3);

                    // INSTALL
                    objUtil.setAttributeInBlock(objBlockInfo, "INSTALLAZIONE", objDevice.INSTALL);

                    // VALVOLA
                    objUtil.setAttributeInBlock(objBlockInfo, "VALVOLA_COD", objDevice.VALVOLA_CODE);
                    objUtil.setAttributeInBlock(objBlockInfo, "VALVOLA_TIPO", objDevice.VALVOLA_TYPE);
                    objUtil.setAttributeInBlock(objBlockInfo, "VALVOLA_VIE", objDevice.VALVOLA_VIE);
                    objUtil.setAttributeInBlock(objBlockInfo, "VALVOLA_PORTATA", objDevice.VALVOLA_PORTATA);
                    objUtil.setAttributeInBlock(objBlockInfo, "VALVOLA_DN", objDevice.VALVOLA_DN);

                    // ATTUATORE
                    objUtil.setAttributeInBlock(objBlockInfo, "ATT_COD", objDevice.ATTUATORE_CODE);
                    objUtil.setAttributeInBlock(objBlockInfo, "ATT_TIPO", objDevice.ATTUATORE_TYPE);
                    objUtil.setAttributeInBlock(objBlockInfo, "ATT_TENSIONE", objDevice.ATTUATORE_VOLTAGGIO);

                    // MISURA
                    objUtil.setAttributeInBlock(objBlockInfo, "MIS_COD", objDevice.MISURA_CODE);
                    objUtil.setAttributeInBlock(objBlockInfo, "MIS_FLUIDO", objDevice.FLUIDO);
                    objUtil.setAttributeInBlock(objBlockInfo, "MIS_PORTATA", objDevice.PORTATA);
                    objUtil.setAttributeInBlock(objBlockInfo, "MIS_DIM", objDevice.DIMENSIONI);
                    // FAN_ALIM takes the actuator voltage, the same value that went into
                    // ATT_TENSIONE.
                    objUtil.setAttributeInBlock(objBlockInfo, "FAN_ALIM", objDevice.ATTUATORE_VOLTAGGIO);

                    // FAN
                    objUtil.setAttributeInBlock(objBlockInfo, "FAN_TUBI", objDevice.TUBI);
                    objUtil.setAttributeInBlock(objBlockInfo, "FAN_TIPO", objDevice.COMANDO);
                    objUtil.setAttributeInBlock(objBlockInfo, "FAN_CONTROLLORE", objDevice.FANCOIL_CODE);
                    objUtil.setAttributeInBlock(objBlockInfo, "FAN_RELE", objDevice.RELAYS_PACK);
                    objUtil.setAttributeInBlock(objBlockInfo, "FAN_SENS", objDevice.SENSORE);
                    objUtil.setAttributeInBlock(objBlockInfo, "AIAA", objDevice.IO_AIA);
                    objUtil.setAttributeInBlock(objBlockInfo, "AIAB", objDevice.IO_AIA);
                    objUtil.setAttributeInBlock(objBlockInfo, "AIP", objDevice.IO_AIP);
                    objUtil.setAttributeInBlock(objBlockInfo, "DI", objDevice.IO_DI);
                    objUtil.setAttributeInBlock(objBlockInfo, "AO", objDevice.IO_AO);
                    objUtil.setAttributeInBlock(objBlockInfo, "DO", objDevice.IO_DO);
                    objUtil.setAttributeInBlock(objBlockInfo, "PL", objDevice.IO_PL);

                    // These calls repeat the AIAA and AIAB tags set from IO_AIA just above, with
                    // the _A and _B values written last.
                    objUtil.setAttributeInBlock(objBlockInfo, "AIAA", objDevice.IO_AIA_A);
                    objUtil.setAttributeInBlock(objBlockInfo, "AIAB", objDevice.IO_AIA_B);
                }
                else
                {
                    MessageBox.Show(objUtil.GetResourceString("ErrorInsertIn", new string[] { bkkName }));
                }

                // Advances to the next slot; only the test at the top of the loop starts a new
                // sheet.
                oX += 36;
                cnt++;
            }

            return true;
        }

        /// <summary>
        /// Adds one sheet per typical block, in m_Tipics order, each with the heading frame, a
        /// title block and the typical block itself at the sheet origin. Numbering continues after
        /// the schematic sheets, and an empty list adds nothing.
        /// </summary>
        private bool ceateSchTipicSheets()
        {
            string basePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");

            string blockName = basePath + "FG_Intestazione.dwg";
            string blockName2 = basePath + "ATT_tav_hvac.dwg";
            string bkkName = "";

            SeldeVia.BlockInsert objBlockInfo;
            SeldeVia.Point objPoint, objPointAttr;

            clUtility objUtil = new clUtility();

            int iT = 0;

            foreach (clTipicBlk objTipic in m_Tipics)
            {
                // iT counts the sheets made here so that the last one can be found.
                iT += 1;

                setToNextSheet(false);

                objPointAttr = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                objBlockInfo = m_doc.ModelSpace.InsertBlock(objPointAttr, blockName, 1, 1, 1, 0);

                objPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);
                objBlockInfo = m_doc.ModelSpace.InsertBlock(objPoint, blockName2, 1, 1, 1, 0);
                objUtil.setAttributeInBlock(objBlockInfo, "NUMFOG", m_sheetNumber.ToString());
                // The last typical sheet shows "--" as its following sheet; the others show the
                // next number.
                if (iT == m_Tipics.Count())
                {
                    objUtil.setAttributeInBlock(objBlockInfo, "NUMFOGSEG", "--");
                }
                else
                {
                    objUtil.setAttributeInBlock(objBlockInfo, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                }

                compileSheetInfos(objBlockInfo);

                // Insert blocks
                bkkName = basePath + objTipic.BlockName + ".dwg";

                objPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                // Inserted at the sheet origin held in objPointAttr, the same point as the heading
                // frame.
                objBlockInfo = m_doc.ModelSpace.InsertBlock(objPointAttr, bkkName, 1, 1, 1, 0);
            }

            return true;
        }

        /// <summary>
        /// Once set, the flag is never cleared, so it reflects every failure since the instance was
        /// made.
        /// </summary>
        public bool errorResult()
        {
            return m_errorResult;
        }

        /// <summary>
        /// Returns the number of the sheet last laid out. After a full exec that is the final
        /// sheet; after a failure in creating the drawing it is still 1.
        /// </summary>
        public int getLastValidSheetNum()
        {
            return m_sheetNumber;
        }

        // 
        // PDF
        // 
        private clPdf m_objPdf;

    }
}
