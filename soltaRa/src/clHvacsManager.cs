/*
 * Builds a multi-sheet drawing in the CAD application from a UTF-8 text data file of NAME=value
 * lines. exec drives the whole run. loadDataFile fills a project header record and 26 numbered
 * slots. ceateNewDrawing copies a template to the output path and opens it. The intro, scheme,
 * typical and free sheet builders then insert blocks sheet by sheet. After that the language is
 * set, the drawing is saved and the data file is deleted. The builders share m_currentX,
 * m_currentY and m_sheetNumber, which only setToNextSheet advances, so they must run in that order
 * starting from the constructor's sheet 1. Failures to create or save the drawing are shown in a
 * message box and kept in a flag read through errorResult, not in return values.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;

using SeldeVia;


namespace soltaRa
{
    public class clHvacsManager
    {
        /// <summary>
        /// Project header record. Every field starts as "" so that the sheet builders can test for
        /// emptiness. Most fields come from the .PRJD section of the data file. NOME_FILE comes
        /// from the output path, and the TOT_ fields come from keys outside that section.
        /// </summary>
        private class clPRJD
        {
            public String NOME_FILE = "";            
            public String NOME_PROGETTO = "";
            public String RIF_PROGETTO = "";
            public String CLIENTE = "";
            public String DATA_CREAZIONE = "";
            public String TENSIONE = "";
            public String TERRA = "";
            public String FREQUENZA = "";


            public String COMMITTENTE = "";
            public String COMMITTENTE2 = "";
            public String COMMITTENTE3 = "";
            public String COMMESSA = "";
            public String COMMESSA2 = "";
            public String COMMESSA3 = "";
            public String CLIENTE2 = "";
            public String NOME_PROGETTO2 = "";
            public String IMPIANTO_MONTE = "";
            public String IMPIANTO_MONTE2 = "";
            public String IN_SBARRE = "";
            public String ICC_SBARRE = "";
            public String CARPENTERIA = "";
            public String CLASSE_ISOLAMENTO = "";
            public String IP = "";


            public String PROGETTO = "";
            public String ARCHIVIO = "";
            public String DISEGNATORE = "";
            public String REVISIONE = "";
            public String TAVOLA = "";
            public String INTESTAZIONE = "";
            public String INTESTAZIONE2 = "";
            public String INTESTAZIONE3 = "";
            public String INTESTAZIONE4 = "";

            /// <summary>
            /// ceateTipicSheets reads this as a ';'-separated list, with one sheet per non-empty
            /// entry.
            /// </summary>
            public String SCHEMI_TIPICI = "";

            /// <summary>
            /// Filled from TOT_ keys outside the project section. ceateSchSheets writes these to
            /// the PID_BASE block, even when they are empty.
            /// </summary>
            public String TOT_AI = "";
            public String TOT_DI = "";
            public String TOT_AO = "";
            public String TOT_DO = "";
            public String TOT_PL = "";

            public clPRJD()
            {
            }
        }

        /// <summary>
        /// One numbered entry of the data file. loadDataFile creates exactly 26 of them, and a key
        /// number n writes slot n - 1, so numbers must lie between 1 and 26. For example, COD_5_02
        /// writes slot 4.
        /// </summary>
        private class clPNLT
        {
            public String SIGLA01 = "";
            public String SIGLA02 = "";
            public String SIGLA03 = "";
            public String COD01 = "";
            public String COD02 = "";
            public String COD03 = "";
            public String DESC_ESTESA = "";
            public String POSIZIONE = "";
            /// <summary>
            /// MAIN_BLK and CONN_BLK are never keys of their own. They are the two halves of
            /// POSIZIONE when its value splits at ';' into exactly two parts, and both are ""
            /// otherwise.
            /// </summary>
            public String MAIN_BLK = "";
            public String CONN_BLK = "";
            /// <summary>
            /// A ';'-separated list. It is written to the connection block only when it has exactly
            /// five parts, taken in the order AO, DO, AI, DI, PL.
            /// </summary>
            public String CONN_BLK_VALUES = "";
            public String MOLTIPLICATORE = "";

            public clPNLT()
            {
            }
        }

        /// <summary>
        /// Sheets form a grid in model space. Each sheet sits 450 units right of the previous one
        /// in its row, each row sits 330 units below the previous row, and the first sheet is at
        /// the base point (16, 1995).
        /// </summary>
        private const double m_sheetsDistanceX = 450D;
        private const double m_sheetsDistanceY = 330D;
        private const double m_baseX = 16D;
        private const double m_baseY = 1995D;

        /// <summary>
        /// Origin and number of the sheet being built. The constructor sets them to sheet 1 at the
        /// base point, and only setToNextSheet changes them after that.
        /// </summary>
        private double m_currentX;
        private double m_currentY;
        private int m_sheetNumber;

        private String m_exeFolder;
        private String m_outDrawing;
        private String m_inDataFile;
        private String m_templateDrawing;

        private bool m_insertLogo;

        private SeldeVia.Application m_pcadApp;
        /// <summary>
        /// Set by ceateNewDrawing. Every builder inserts into its model space, and saveDrawing
        /// saves it.
        /// </summary>
        private SeldeVia.Document m_doc;
        private clPdf m_objPdf;

        /// <summary>
        /// Becomes true when copying, opening or saving the drawing fails. Nothing in this class
        /// sets it back to false.
        /// </summary>
        private bool m_errorResult;

        /// <summary>
        /// Every raw line of the data file is appended here in read order, including section
        /// markers and lines that no parser case matched.
        /// </summary>
        private List<String> m_dataLines = new List<String>();
        private List<clSheet> m_Sheets = new List<clSheet>();   

        private List<clPNLT> m_Pnlt = new List<clPNLT>();

        private clPRJD m_Prjd = new clPRJD();


        /// <summary>
        /// Writes the project header into the given block as named attributes. A field that is ""
        /// is skipped, so the block keeps whatever value it already held for that attribute.
        /// Several attribute names differ from the field names: CLIENTE goes to CLIENTE1,
        /// INTESTAZIONE to INTESTAZIONE1, NOME_PROGETTO to IMPIANTO and IMPIANTO_MONTE to
        /// Q_IMP_MONTE1.
        /// </summary>
        private void compileSheetInfos(SeldeVia.BlockInsert blk)
        {

            clUtility objUti = new clUtility();
            
            if (m_Prjd.NOME_FILE != "")
            {
                objUti.setAttributeInBlock(blk, "FILE", m_Prjd.NOME_FILE);
            }


            if (m_Prjd.PROGETTO != "")
            {
                objUti.setAttributeInBlock(blk, "PROGETTO", m_Prjd.PROGETTO);
            }

            if (m_Prjd.ARCHIVIO != "")
            {
                objUti.setAttributeInBlock(blk, "ARCHIVIO", m_Prjd.ARCHIVIO);
            }

            if (m_Prjd.DATA_CREAZIONE != "")
            {
                objUti.setAttributeInBlock(blk, "DATA", m_Prjd.DATA_CREAZIONE);
            }

            if (m_Prjd.DISEGNATORE != "")
            {
                objUti.setAttributeInBlock(blk, "DISEGNATORE", m_Prjd.DISEGNATORE);
            }

            if (m_Prjd.CLIENTE != "")
            {
                objUti.setAttributeInBlock(blk, "CLIENTE1", m_Prjd.CLIENTE);
            }

            if (m_Prjd.CLIENTE2 != "")
            {
                objUti.setAttributeInBlock(blk, "CLIENTE2", m_Prjd.CLIENTE2);
            }

            if (m_Prjd.INTESTAZIONE != "")
            {
                objUti.setAttributeInBlock(blk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            }

            if (m_Prjd.INTESTAZIONE2 != "")
            {
                objUti.setAttributeInBlock(blk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            }

            if (m_Prjd.INTESTAZIONE3 != "")
            {
                objUti.setAttributeInBlock(blk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            }

            if (m_Prjd.INTESTAZIONE4 != "")
            {
                objUti.setAttributeInBlock(blk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
            }

            if (m_Prjd.NOME_PROGETTO != "")
            {
                objUti.setAttributeInBlock(blk, "IMPIANTO", m_Prjd.NOME_PROGETTO);
            }

            if (m_Prjd.NOME_PROGETTO2 != "")
            {
                objUti.setAttributeInBlock(blk, "IMPIANTO2", m_Prjd.NOME_PROGETTO2);
            }

            if (m_Prjd.TAVOLA != "")
            {
                objUti.setAttributeInBlock(blk, "TAVOLA", m_Prjd.TAVOLA);
            }

            if (m_Prjd.COMMITTENTE != "")
            {
                objUti.setAttributeInBlock(blk, "COMMITTENTE1", m_Prjd.COMMITTENTE);
            }

            if (m_Prjd.COMMITTENTE2 != "")
            {
                objUti.setAttributeInBlock(blk, "COMMITTENTE2", m_Prjd.COMMITTENTE2);
            }

            if (m_Prjd.COMMITTENTE3 != "")
            {
                objUti.setAttributeInBlock(blk, "COMMITTENTE3", m_Prjd.COMMITTENTE3);
            }

            if (m_Prjd.COMMESSA != "")
            {
                objUti.setAttributeInBlock(blk, "COMMESSA1", m_Prjd.COMMESSA);
            }

            if (m_Prjd.COMMESSA2 != "")
            {
                objUti.setAttributeInBlock(blk, "COMMESSA2", m_Prjd.COMMESSA2);
            }

            if (m_Prjd.COMMESSA3 != "")
            {
                objUti.setAttributeInBlock(blk, "COMMESSA3", m_Prjd.COMMESSA3);
            }

            if (m_Prjd.IMPIANTO_MONTE != "")
            {
                objUti.setAttributeInBlock(blk, "Q_IMP_MONTE1", m_Prjd.IMPIANTO_MONTE);
            }

            if (m_Prjd.IMPIANTO_MONTE2 != "")
            {
                objUti.setAttributeInBlock(blk, "Q_IMP_MONTE2", m_Prjd.IMPIANTO_MONTE2);
            }
        }

        /// <summary>
        /// Advances the sheet number and moves the current point. Sheet 2 starts a new row at the
        /// base X, below sheet 1. Beyond sheet 5, every number where (n - 1) % 5 == 1 (7, 12, 17
        /// and so on) starts another row, so the rows hold sheets 2-6, 7-11, and so on. For
        /// example, sheet 7 lands at X 16, Y 1995 - 330 - 330 = 1335, and sheet 8 at X 466 on the
        /// same row. With isIntroSheet true, sheet 2 goes right of sheet 1 on the first row
        /// instead.
        /// </summary>
        private bool setToNextSheet(bool isIntroSheet)
        {

            m_sheetNumber += 1;

            if (m_sheetNumber == 2 & isIntroSheet)
            {
                m_currentX = m_currentX + m_sheetsDistanceX;
            }
            else if (m_sheetNumber == 2)
            {
                m_currentX = m_baseX;
                m_currentY = m_currentY - m_sheetsDistanceY;
            }
            else if (m_sheetNumber > 5 & ((m_sheetNumber - 1) % 5) == 1)
            {
                m_currentX = m_baseX;
                m_currentY = m_currentY - m_sheetsDistanceY;
            }
            else
            {
                m_currentX = m_currentX + m_sheetsDistanceX;
            }

            return true;
        }

        /// <summary>
        /// Removes the input data file. Any exception from File.Delete is swallowed and the method
        /// still returns true, so a file that cannot be deleted stays in place without notice.
        /// </summary>
        private Boolean deleteDataFile()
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
        /// Rebuilds all parsed state from scratch: the raw lines, a new project record and 26 empty
        /// slots. Because of this, a second call never mixes in data from an earlier file. A
        /// missing file makes the StreamReader constructor throw, and nothing here catches that.
        /// </summary>
        private Boolean loadDataFile()
        {

            String line;
            String pName;
            String pValue;
            String subPname = "";
            Int32 idx;

            Boolean inPrjdSect = false;

            m_dataLines.Clear();
            m_Pnlt.Clear();

            m_Prjd = new clPRJD() { };

            for (int x = 0; x < 26; x++)
            {
                m_Pnlt.Add(new clPNLT() { });
            }

            // The file name of the output drawing, not anything from the data file, goes into the
            // FILE attributes of every sheet.
            m_Prjd.NOME_FILE = Path.GetFileName(m_outDrawing);

            StreamReader sr = new StreamReader(m_inDataFile, Encoding.UTF8);

            // Peek returns -1 at the end of the stream, which ends the loop after the last line.
            while (sr.Peek() >= 0)  
            {
                line = sr.ReadLine();

                // A line starting ".PRJD" opens the project section and a line starting ".PLNT"
                // closes it. In between, every "NAME=value" line fills
                // a project field, split at the first '=', so values may contain '='. Unknown
                // names are ignored.
                if (line.Length > 4 && line.Substring(0, 5) == ".PRJD")
                { 
                    inPrjdSect = true; 
                }
                
                if (line.Length > 4 && line.Substring(0, 5) == ".PLNT")
                { 
                    // This test runs before both parsers, so the .PLNT line itself is already
                    // treated as outside the section and goes to the key parser below.
                    inPrjdSect = false; 
                }                


                if (inPrjdSect)
                {
                    idx = line.IndexOf('=');

                    if (idx > -1)
                    {
                        pName = line.Substring(0, idx);
                        pValue = line.Substring(idx +1);

                        switch (pName)
                        {
                            case "NOME_PROGETTO":
                                { m_Prjd.NOME_PROGETTO = pValue; break; }
                            case "RIF_PROGETTO":
                                { m_Prjd.RIF_PROGETTO = pValue; break; }
                            case "CLIENTE":
                                { m_Prjd.CLIENTE = pValue; break; }
                            case "CLIENTE2":
                                { m_Prjd.CLIENTE2 = pValue; break; }
                            case "DATA_CREAZIONE":
                                { m_Prjd.DATA_CREAZIONE = pValue; break; }
                            case "TENSIONE":
                                { m_Prjd.TENSIONE = pValue; break; }
                            case "TERRA":
                                { m_Prjd.TERRA = pValue; break; }
                            case "FREQUENZA":
                                { m_Prjd.FREQUENZA = pValue; break; }
                            case "COMMITTENTE":
                                { m_Prjd.COMMITTENTE = pValue; break; }
                            case "COMMITTENTE2":
                                { m_Prjd.COMMITTENTE2 = pValue; break; }
                            case "COMMITTENTE3":
                                { m_Prjd.COMMITTENTE3 = pValue; break; }
                            case "COMMESSA":
                                { m_Prjd.COMMESSA = pValue; break; }
                            case "COMMESSA2":
                                { m_Prjd.COMMESSA2 = pValue; break; }
                            case "COMMESSA3":
                                { m_Prjd.COMMESSA3 = pValue; break; }
                            case "NOME_PROGETTO2":
                                { m_Prjd.NOME_PROGETTO2 = pValue; break; }
                            case "IMPIANTO_MONTE":
                                { m_Prjd.IMPIANTO_MONTE = pValue; break; }
                            case "IMPIANTO_MONTE2":
                                { m_Prjd.IMPIANTO_MONTE2 = pValue; break; }
                            case "IN_SBARRE":
                                { m_Prjd.IN_SBARRE = pValue; break; }
                            case "ICC_SBARRE":
                                { m_Prjd.ICC_SBARRE = pValue; break; }
                            case "CARPENTERIA":
                                { m_Prjd.CARPENTERIA = pValue; break; }
                            case "CLASSE_ISOLAMENTO":
                                { m_Prjd.CLASSE_ISOLAMENTO = pValue; break; }
                            case "IP":
                                { m_Prjd.IP = pValue; break; }
                            case "PROGETTO":
                                { m_Prjd.PROGETTO = pValue; break; }
                            case "ARCHIVIO":
                                { m_Prjd.ARCHIVIO = pValue; break; }
                            case "DISEGNATORE":
                                { m_Prjd.DISEGNATORE = pValue; break; }
                            case "REVISIONE":
                                { m_Prjd.REVISIONE = pValue; break; }
                            case "TAVOLA":
                                { m_Prjd.TAVOLA = pValue; break; }
                            case "INTESTAZIONE1":
                                { m_Prjd.INTESTAZIONE = pValue; break; }
                            case "INTESTAZIONE2":
                                { m_Prjd.INTESTAZIONE2 = pValue; break; }
                            case "INTESTAZIONE3":
                                { m_Prjd.INTESTAZIONE3 = pValue; break; }
                            case "INTESTAZIONE4":
                                { m_Prjd.INTESTAZIONE4 = pValue; break; }
                            case "SCHEMI_TIPICI":
                                { m_Prjd.SCHEMI_TIPICI = pValue; break; }
                        }
                    }
                }

                // Outside the project section, the key before the first '=' is split at '_' and
                // its first part decides how the rest is read. Keys without '_' are skipped. For
                // example, SIGLA_3_02=A1 gives slot index 2 and field SIGLA02, so
                // m_Pnlt[2].SIGLA02 becomes "A1".
                idx = line.IndexOf('=');

                if (!inPrjdSect && idx > -1)
                {
                    
                    pName = line.Substring(0, idx);
                    pValue = line.Substring(idx + 1);

                    String[] parts = pName.Split('_');

                    if (parts.Count() > 1)
                    {
                        pName = parts[0];
                        idx = -1;
                        subPname = "";

                        // SIGLA and COD keys carry a number and then a suffix. The suffix joins
                        // the prefix to pick the field, so only 01, 02 and 03 match a case below.
                        // A non-numeric number makes Convert.ToInt16 throw, and a number outside
                        // 1-26 throws when the slot is indexed. Neither exception is caught here.
                        if (pName == "SIGLA" || pName == "COD")
                        {
                            idx = Convert.ToInt16(parts[1]) - 1;
                            subPname = parts[0] + parts[2];
                        }
                        else if (pName == "POSIZIONE" && parts.Count() == 2)
                        {
                            idx = Convert.ToInt16(parts[1]) - 1;
                            subPname = parts[0];
                        }
                        else if (pName == "POSIZIONE" && parts.Count() == 3)
                        {
                            idx = Convert.ToInt16(parts[1]) - 1;
                            subPname = "POSIZIONE_VALORI";
                        }
                        else if (pName == "DESC" && parts[1] == "ESTESA")
                        {
                            idx = Convert.ToInt16(parts[2]) - 1;
                            subPname = "DESC_ESTESA";
                        }
                        else if (pName == "TOT" )
                        {
                            subPname = "TOT_" + parts[1];
                        }
                        else if (pName == "NUM" && parts[1] == "FANCOIL")
                        {
                            subPname = pName + "_" + parts[1];
                        }
                        else if (pName == "MOLTIPLICATORE")
                        {
                            idx = Convert.ToInt16(parts[1]) - 1;
                            subPname = pName;
                        }

                        // subPname stays "" for any other key pattern, which matches no case, so
                        // no field changes.
                        switch (subPname)
                        {
                            case "SIGLA01":
                                { m_Pnlt[idx].SIGLA01 = pValue; break; }
                            case "SIGLA02":
                                { m_Pnlt[idx].SIGLA02 = pValue; break; }
                            case "SIGLA03":
                                { m_Pnlt[idx].SIGLA03 = pValue; break; }
                            case "COD01":
                                { m_Pnlt[idx].COD01 = pValue; break; }
                            case "COD02":
                                { m_Pnlt[idx].COD02 = pValue; break; }
                            case "COD03":
                                { m_Pnlt[idx].COD03 = pValue; break; }
                            case "DESC_ESTESA":
                                { m_Pnlt[idx].DESC_ESTESA = pValue; break; }
                            case "POSIZIONE":
                                { 
                                    // For example, POSIZIONE_2=MAINX;CONNY sets MAIN_BLK to MAINX
                                    // and CONN_BLK to CONNY in slot 1. A value with one or three
                                    // parts clears both, and ceateSchSheets then falls back to its
                                    // position-based default block, if one exists for that slot.
                                    String[] pPosPart = pValue.Split(';');
                                    m_Pnlt[idx].POSIZIONE = pValue; 
                                    if (pPosPart.Count() ==2)
                                    {
                                        m_Pnlt[idx].MAIN_BLK = pPosPart[0];
                                        m_Pnlt[idx].CONN_BLK = pPosPart[1];
                                    }
                                    else
                                    {
                                        m_Pnlt[idx].MAIN_BLK = "";
                                        m_Pnlt[idx].CONN_BLK = "";
                                    }
                                    break; 
                                }
                            case "POSIZIONE_VALORI":
                                { m_Pnlt[idx].CONN_BLK_VALUES = pValue; break; }
                            case "TOT_AI":
                                { m_Prjd.TOT_AI = pValue; break; }
                            case "TOT_DI":
                                { m_Prjd.TOT_DI = pValue; break; }
                            case "TOT_AO":
                                { m_Prjd.TOT_AO = pValue; break; }
                            case "TOT_DO":
                                { m_Prjd.TOT_DO = pValue; break; }
                            case "TOT_PL":
                                { m_Prjd.TOT_PL = pValue; break; }
                            case "MOLTIPLICATORE":
                                { 
                                    m_Pnlt[idx].MOLTIPLICATORE = pValue; 
                                    break; 
                                }

                        }
                    }
                }

                // Every line is stored, whichever branch handled it.
                m_dataLines.Add(line);
            }

            sr.Close();

            return true;
        }

        /// <summary>
        /// Copies the template over any existing output file, opens the copy as m_doc and sets the
        /// document type. On an exception it shows the message and sets m_errorResult. It returns
        /// true either way, and exec checks the flag to stop before any sheet is built.
        /// </summary>
        private Boolean ceateNewDrawing()
        {
            clUtility objUtl = new clUtility();

            try
            {
                File.Copy(m_templateDrawing, m_outDrawing, true);

                m_doc = m_pcadApp.Documents.Open(m_outDrawing);
                objUtl.saveDocumentType(m_pcadApp, SheetManagerType.Knx);
            }
            catch (Exception ex)
            {
                MessageBox.Show("CreateNewDrawing : " + ex.Message);
                m_errorResult = true;
            }

            return true;
        }


        /// <summary>
        /// Saves m_doc to the output path in the format given by the caller's integer, cast to
        /// FileVersions. A failure is reported only by a message box and m_errorResult.
        /// </summary>
        private Boolean saveDrawing(int dwgVersion)
        {
            try
            {
                m_doc.SaveAs(m_outDrawing, (FileVersions)dwgVersion);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                m_errorResult = true;
            }

            return true;
        }

        /// <summary>
        /// Builds sheet 1 at the current point without advancing the sheet number, so it depends on
        /// the constructor's start state and must run before the other builders. The project block
        /// and the sheet block share one insert point. The project block is filled through
        /// compileSheetInfos, which skips empty values, while the sheet block is written field by
        /// field.
        /// </summary>
        private Boolean ceateIntroSheets()
        {

            String posBlockPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_INTESTAZIONE.dwg");
            String legBlockPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_LEGENDA.dwg");
            String prjPdfBlockPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_PROG_HVAC.dwg");
            String sheetPdfBlockPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_TAV_hvac.dwg");

            BlockInsert objBlock;
            SeldeVia.Point ptTitleBlock;
            clUtility objUti = new clUtility();


            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, posBlockPath, 1D, 1D, 1D, 0D);
            InsertLogo(ptTitleBlock);

            // All title blocks go 16 units left of and 305 units below the frame origin. The same
            // offset is used on every sheet.
            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX+ -16D, m_currentY +-305D);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, prjPdfBlockPath, 1D, 1D, 1D, 0D);
            compileSheetInfos(objBlock);


            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, sheetPdfBlockPath, 1D, 1D, 1D, 0D);

            // Only the plant name is guarded here. The fields below are written even when they are
            // empty.
            if (m_Prjd.NOME_PROGETTO != "")
            {
                objUti.setAttributeInBlock(objBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);
            }

            // NUMFOGSEG is the following sheet number, here 2, which is the first sheet
            // ceateSchSheets builds.
            objUti.setAttributeInBlock(objBlock, "NUMFOG", m_sheetNumber.ToString());
            objUti.setAttributeInBlock(objBlock, "NUMFOGSEG", (m_sheetNumber +1).ToString());
            objUti.setAttributeInBlock(objBlock, "FILE", m_Prjd.NOME_FILE);
            objUti.setAttributeInBlock(objBlock, "PROGETTO", m_Prjd.PROGETTO);
            objUti.setAttributeInBlock(objBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
            objUti.setAttributeInBlock(objBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
            objUti.setAttributeInBlock(objBlock, "CLIENTE1", m_Prjd.CLIENTE);
            objUti.setAttributeInBlock(objBlock, "CLIENTE2", m_Prjd.CLIENTE2);

            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

            objUti.setAttributeInBlock(objBlock, "DATA", m_Prjd.DATA_CREAZIONE);


            return true;
        }

        /// <summary>
        /// Builds two sheets. The first lists every slot that has a code, tag or description as
        /// rows of a table. The second places each slot's main and connection blocks, or a default
        /// chosen by slot position, and ends with the totals block. Block paths are the converted
        /// block folder with a file name appended.
        /// </summary>
        private Boolean ceateSchSheets()
        {
            String exePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");

            String posBlockPath = exePath + "FG_INTESTAZIONE.dwg";
            String sheetPdfBlockPath = exePath + "ATT_TAV_hvac.dwg";

            String blkPath = "";

            BlockInsert objBlock;
            SeldeVia.Point ptTitleBlock;

            double tmpCX = 0;
            double tmpCY = 0;

            clUtility objUti = new clUtility();
            String tmpStr = "";
            Int32 df;

            // A fixed '.' decimal separator makes the coordinate parsing below give the same
            // result whatever the machine's culture.
            NumberFormatInfo mynfi = new System.Globalization.NumberFormatInfo();
            mynfi.NumberDecimalSeparator = ".";


            // This sheet becomes sheet 2, and the one built below becomes sheet 3.
            setToNextSheet(false);
            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, posBlockPath, 1D, 1D, 1D, 0D);
            InsertLogo(ptTitleBlock);

            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX + -16D, m_currentY + -305D);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, sheetPdfBlockPath, 1D, 1D, 1D, 0D);


            objUti.setAttributeInBlock(objBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);

            objUti.setAttributeInBlock(objBlock, "NUMFOG", m_sheetNumber.ToString());
            objUti.setAttributeInBlock(objBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
            objUti.setAttributeInBlock(objBlock, "FILE", m_Prjd.NOME_FILE);
            objUti.setAttributeInBlock(objBlock, "PROGETTO", m_Prjd.PROGETTO);
            objUti.setAttributeInBlock(objBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
            objUti.setAttributeInBlock(objBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
            objUti.setAttributeInBlock(objBlock, "CLIENTE1", m_Prjd.CLIENTE);
            objUti.setAttributeInBlock(objBlock, "CLIENTE2", m_Prjd.CLIENTE2);

            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

            objUti.setAttributeInBlock(objBlock, "DATA", m_Prjd.DATA_CREAZIONE);

            // The table header sits at the sheet origin, and the first row starts at the same
            // point. Each filled row goes 9.9 units below the previous one. For example, if only
            // slots 0, 4 and 9 are filled, their rows go at Y, Y - 9.9 and Y - 19.8, with no gap
            // for the empty slots.
            blkPath = exePath + "TAB_DESC.dwg";
            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, blkPath, 1D, 1D, 1D, 0D);

            tmpCX = m_currentX;
            tmpCY = m_currentY;

            foreach (clPNLT pnltItem in m_Pnlt)
            {

                if (pnltItem.SIGLA01 != "" || pnltItem.SIGLA02 != "" || pnltItem.SIGLA03 != ""
                    || pnltItem.COD01 != "" || pnltItem.COD02 != "" || pnltItem.COD03 != ""
                    || pnltItem.DESC_ESTESA != "")
                {    
                    blkPath = exePath + "TAB_DESC_L.dwg";
                    ptTitleBlock = m_pcadApp.Library.CreatePoint(tmpCX, tmpCY);
                    objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, blkPath, 1D, 1D, 1D, 0D);

                    objUti.setAttributeInBlock(objBlock, "COD_01", pnltItem.COD01);
                    objUti.setAttributeInBlock(objBlock, "COD_02", pnltItem.COD02);
                    objUti.setAttributeInBlock(objBlock, "COD_03", pnltItem.COD03);
                    objUti.setAttributeInBlock(objBlock, "SIGLA_01", pnltItem.SIGLA01);
                    objUti.setAttributeInBlock(objBlock, "SIGLA_02", pnltItem.SIGLA02);
                    objUti.setAttributeInBlock(objBlock, "SIGLA_03", pnltItem.SIGLA03);
                    objUti.setAttributeInBlock(objBlock, "DESC_ESTESA", pnltItem.DESC_ESTESA);

                    tmpCY += -9.9;
                }
            }

            setToNextSheet(false);
            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, posBlockPath, 1D, 1D, 1D, 0D);
            InsertLogo(ptTitleBlock);

            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX + -16D, m_currentY + -305D);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, sheetPdfBlockPath, 1D, 1D, 1D, 0D);

            objUti.setAttributeInBlock(objBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);

            objUti.setAttributeInBlock(objBlock, "NUMFOG", m_sheetNumber.ToString());
            objUti.setAttributeInBlock(objBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
            objUti.setAttributeInBlock(objBlock, "FILE", m_Prjd.NOME_FILE);
            objUti.setAttributeInBlock(objBlock, "PROGETTO", m_Prjd.PROGETTO);
            objUti.setAttributeInBlock(objBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
            objUti.setAttributeInBlock(objBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
            objUti.setAttributeInBlock(objBlock, "CLIENTE1", m_Prjd.CLIENTE);
            objUti.setAttributeInBlock(objBlock, "CLIENTE2", m_Prjd.CLIENTE2);

            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            objUti.setAttributeInBlock(objBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

            objUti.setAttributeInBlock(objBlock, "DATA", m_Prjd.DATA_CREAZIONE);

            // x is the slot position, 0-25. It counts every slot, with or without a main block,
            // and picks the default block when MAIN_BLK is empty.
            int x = 0;

            foreach (clPNLT pnltItem in m_Pnlt)
            {
                
                // Main blocks are inserted at the sheet origin itself, with no per-slot offset.
                if (pnltItem.MAIN_BLK != "")
                {
                    blkPath = exePath + pnltItem.MAIN_BLK + ".dwg";

                    if (File.Exists(blkPath))
                    {
                        ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, blkPath, 1D, 1D, 1D, 0D);
                        
                        objUti.setAttributeInBlock(objBlock, "MOLTIPLICATORE", pnltItem.MOLTIPLICATORE);

                        if (pnltItem.SIGLA01 !="")
                        {
                            objUti.setAttributeInBlock(objBlock, "SIGLA_01", pnltItem.SIGLA01);
                        }
                    }
                    else {
                        MessageBox.Show(objUti.GetResourceString("ErrorInsertIn", blkPath));
                    }

                    
                    if (pnltItem.CONN_BLK != "")
                    {
                        tmpCX = 0;
                        tmpCY = 0;

                        tmpStr = objUti.getAttributeValueInBlock(objBlock, "PUNTO0");
                        df = tmpStr.IndexOf(":");

                        if (df > -1)
                        {
                            tmpCX = Convert.ToDouble(tmpStr.Substring(0, df).Replace(',', '.'), mynfi);
                            tmpCY = Convert.ToDouble(tmpStr.Substring(df + 1).Replace(',', '.'), mynfi) * -1;

                            blkPath = exePath + pnltItem.CONN_BLK + ".dwg";
                            if (File.Exists(blkPath))
                            {
                                ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX + tmpCX, m_currentY + tmpCY);
                                objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, blkPath, 1D, 1D, 1D, 0D);

                                if (pnltItem.CONN_BLK_VALUES != "")
                                {
                                    String[] pPosPart = pnltItem.CONN_BLK_VALUES.Split(';');
                                    // The five values map by position to AO, DO, AI, DI and PL.
                                    // Any other count leaves those attributes as they are in the
                                    // block.
                                    if (pPosPart.Count() == 5)
                                    {
                                        objUti.setAttributeInBlock(objBlock, "AO", pPosPart[0]);
                                        objUti.setAttributeInBlock(objBlock, "DO", pPosPart[1]);
                                        objUti.setAttributeInBlock(objBlock, "AI", pPosPart[2]);
                                        objUti.setAttributeInBlock(objBlock, "DI", pPosPart[3]);
                                        objUti.setAttributeInBlock(objBlock, "PL", pPosPart[4]);
                                    }
                                }
                            }
                            else {
                                    MessageBox.Show(objUti.GetResourceString("ErrorInsertIn", blkPath));
                            }

                        }
                    }
                }
                else
                {
                    blkPath = "";

                    // Only positions 0-3, 7 and 8 have a default block. For example, slot 7
                    // without a main block gets hvacsConn05. Any other position without MAIN_BLK
                    // inserts nothing.
                    switch (x)
                    {
                        case 0:
                            {
                                blkPath = exePath + "hvacsConn01.dwg";
                                break;
                            }
                        case 1:
                            {
                                blkPath = exePath + "hvacsConn02.dwg";
                                break;
                            }
                        case 2:
                            {
                                blkPath = exePath + "hvacsConn03.dwg";
                                break;
                            }
                        case 3:
                            {
                                blkPath = exePath + "hvacsConn04.dwg";
                                break;
                            }
                        case 7:
                            {
                                blkPath = exePath + "hvacsConn05.dwg";
                                break;
                            }
                        case 8:
                            {
                                blkPath = exePath + "hvacsConn06.dwg";
                                break;
                            }
                    }

                    if (blkPath != "")
                    {


                        if (File.Exists(blkPath))
                        {
                            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, blkPath, 1D, 1D, 1D, 0D);
                        }
                        else
                        {
                            MessageBox.Show(objUti.GetResourceString("ErrorInsertIn", blkPath));
                        }
                    }
                        
                }

                x++;
            }


            // Placed last, at the origin of the second scheme sheet, with the five project totals.
            blkPath = exePath + "PID_BASE.dwg";
            ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, blkPath, 1D, 1D, 1D, 0D);

            objUti.setAttributeInBlock(objBlock, "TOT_AI", m_Prjd.TOT_AI);
            objUti.setAttributeInBlock(objBlock, "TOT_DI", m_Prjd.TOT_DI);
            objUti.setAttributeInBlock(objBlock, "TOT_AO", m_Prjd.TOT_AO);
            objUti.setAttributeInBlock(objBlock, "TOT_DO", m_Prjd.TOT_DO);
            objUti.setAttributeInBlock(objBlock, "TOT_PL", m_Prjd.TOT_PL);


            return true;
        }

        /// <summary>
        /// Adds one sheet per non-empty entry of SCHEMI_TIPICI, split at ';'. Only the text before
        /// the first ':' of an entry is used, as a block file name in the block folder. For
        /// example, "TIPA:1;;TIPB" gives two sheets with TIPA.dwg and TIPB.dwg and skips the empty
        /// entry. An empty SCHEMI_TIPICI adds no sheet.
        /// </summary>
        private Boolean ceateTipicSheets()
        {
            String exePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");

            String posBlockPath = exePath + "FG_INTESTAZIONE.dwg";
            String sheetPdfBlockPath = exePath + "ATT_TAV_hvac.dwg";

            String blkPath = "";

            BlockInsert objBlock;
            SeldeVia.Point ptTitleBlock;

            clUtility objUti = new clUtility();



            String[] tp = m_Prjd.SCHEMI_TIPICI.Split(';');

            foreach (String s in tp)
            {
                if (s != "")
                {
                    blkPath = s.Split(':')[0];

                    setToNextSheet(false);
                    ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                    objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, posBlockPath, 1D, 1D, 1D, 0D);
                    InsertLogo(ptTitleBlock);

                    ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX + -16D, m_currentY + -305D);
                    objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, sheetPdfBlockPath, 1D, 1D, 1D, 0D);


                    objUti.setAttributeInBlock(objBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);

                    objUti.setAttributeInBlock(objBlock, "NUMFOG", m_sheetNumber.ToString());
                    objUti.setAttributeInBlock(objBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                    objUti.setAttributeInBlock(objBlock, "FILE", m_Prjd.NOME_FILE);
                    objUti.setAttributeInBlock(objBlock, "PROGETTO", m_Prjd.PROGETTO);
                    objUti.setAttributeInBlock(objBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
                    objUti.setAttributeInBlock(objBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
                    objUti.setAttributeInBlock(objBlock, "CLIENTE1", m_Prjd.CLIENTE);
                    objUti.setAttributeInBlock(objBlock, "CLIENTE2", m_Prjd.CLIENTE2);

                    objUti.setAttributeInBlock(objBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                    objUti.setAttributeInBlock(objBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                    objUti.setAttributeInBlock(objBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                    objUti.setAttributeInBlock(objBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

                    objUti.setAttributeInBlock(objBlock, "DATA", m_Prjd.DATA_CREAZIONE);

                    // The frame and title block are already inserted at this point, so a missing
                    // typical block still leaves a titled sheet and shows a message.
                    blkPath = exePath + blkPath + ".dwg";

                    if (File.Exists(blkPath))
                    {
                        ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, blkPath, 1D, 1D, 1D, 0D);
                    }
                    else {
                        MessageBox.Show(objUti.GetResourceString("ErrorInsertIn", blkPath));
                    }
                }
            }

            return true;

        }

        /// <summary>
        /// Appends exactly five sheets that use the FG_TOPO frame and carry no content block. exec
        /// calls this builder last, so the fifth sheet gets "-" as its following sheet number
        /// instead of a number.
        /// </summary>
        private Boolean ceateFreeSheets()
        {
            String exePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");

            String posBlockPath = exePath + "FG_TOPO.dwg";
            String sheetPdfBlockPath = exePath + "ATT_TAV_hvac.dwg";

            BlockInsert objBlock;
            SeldeVia.Point ptTitleBlock;
            clUtility objUti = new clUtility();

            Int32 sheetsNum = 5;

            for (Int32 x = 1; x <= sheetsNum; x++)
            {
                setToNextSheet(false);

                ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, posBlockPath, 1D, 1D, 1D, 0D);
                InsertLogo(ptTitleBlock);

                ptTitleBlock = m_pcadApp.Library.CreatePoint(m_currentX + -16D, m_currentY + -305D);
                objBlock = m_doc.ModelSpace.InsertBlock(ptTitleBlock, sheetPdfBlockPath, 1D, 1D, 1D, 0D);

                objUti.setAttributeInBlock(objBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);

                objUti.setAttributeInBlock(objBlock, "NUMFOG", m_sheetNumber.ToString());
                if (x < sheetsNum) {
                    objUti.setAttributeInBlock(objBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                } else {
                    objUti.setAttributeInBlock(objBlock, "NUMFOGSEG", "-");
                }
                
                objUti.setAttributeInBlock(objBlock, "FILE", m_Prjd.NOME_FILE);
                objUti.setAttributeInBlock(objBlock, "PROGETTO", m_Prjd.PROGETTO);
                objUti.setAttributeInBlock(objBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
                objUti.setAttributeInBlock(objBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
                objUti.setAttributeInBlock(objBlock, "CLIENTE1", m_Prjd.CLIENTE);
                objUti.setAttributeInBlock(objBlock, "CLIENTE2", m_Prjd.CLIENTE2);

                objUti.setAttributeInBlock(objBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                objUti.setAttributeInBlock(objBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                objUti.setAttributeInBlock(objBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                objUti.setAttributeInBlock(objBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

                objUti.setAttributeInBlock(objBlock, "DATA", m_Prjd.DATA_CREAZIONE);
            }

            return true;

        }

        /// <summary>
        /// Inserts the logo only when the constructor enabled it and the logo file exists. It goes
        /// 5 units left of and 292 units below the given frame origin; otherwise nothing is
        /// inserted.
        /// </summary>
        private void InsertLogo(SeldeVia.Point ptTitleBlock)
        {
            String logoPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\__LOGO_PERS__.dwg");

            if (m_insertLogo == true && System.IO.File.Exists(logoPath))
            {
                SeldeVia.Point ptLogo = m_pcadApp.Library.CreatePoint(ptTitleBlock.x - 5D, ptTitleBlock.y - 292D);
                m_doc.ModelSpace.InsertBlock(ptLogo, logoPath, 1D, 1D, 1D, 0D);
            }
        }
        /// <summary>
        /// Tells whether creating or saving the drawing failed. Read it after exec, which returns
        /// true in both cases.
        /// </summary>
        public Boolean errorResult()
        {
            return m_errorResult;
        }

        /// <summary>
        /// After exec, this is the number of the last sheet built. For example, one intro sheet,
        /// two scheme sheets, two typical sheets and five free sheets give 1 + 2 + 2 + 5 = 10.
        /// </summary>
        public int getLastValidSheetNum()
        {
            return m_sheetNumber;
        }

        /// <summary>
        /// Only stores paths and options. The template path is derived from basePath, and the run
        /// starts at sheet 1 on the base point, which ceateIntroSheets depends on.
        /// </summary>
        public clHvacsManager(SeldeVia.Application cadapp, clPdf objPdf, String basePath, String inKnx, String outDwg, bool insLogo)
        {
            m_pcadApp = cadapp;
            m_exeFolder = basePath;
            m_outDrawing = outDwg;
            m_inDataFile = inKnx;
            m_objPdf = objPdf;
            m_templateDrawing = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\Blocchi\\hvacsTemplate.dwg");
            
            m_currentX = m_baseX;
            m_currentY = m_baseY;
            m_sheetNumber = 1;
            m_insertLogo = insLogo;

        }

        /// <summary>
        /// Runs the whole build in a fixed order. If the drawing cannot be created, it deletes the
        /// data file and returns at once. Otherwise the data file is deleted after saving, even if
        /// the save failed. Both paths return true, so the outcome must be read through
        /// errorResult.
        /// </summary>
        public Boolean exec(FormProgress fp, Int32 dwgVersion, int language)
        {

            clUtility objUtl = new clUtility();

            fp.setProgress(1);
            fp.setLabel(objUtl.GetResourceString("DataLoad"));

            // Exceptions from loading are not caught here, so they leave exec before the data file
            // is deleted.
            loadDataFile();

            fp.setProgress(2);
            fp.setLabel(objUtl.GetResourceString("MakeNewDrawing"));

            ceateNewDrawing();

            if (m_errorResult)
            {
                deleteDataFile();
                return true;
            }

            fp.setProgress(3);
            fp.setLabel(objUtl.GetResourceString("MakeIntro"));
            // The builders must keep this order, because each one continues from the sheet number
            // and position left by the previous one.
            ceateIntroSheets();
            fp.setProgress(4);
            fp.setLabel(objUtl.GetResourceString("MakeScheme"));
            ceateSchSheets();
            fp.setProgress(4);
            fp.setLabel(objUtl.GetResourceString("MakeTip"));
            ceateTipicSheets();
            fp.setProgress(5);
            fp.setLabel(objUtl.GetResourceString("MakeFree"));
            ceateFreeSheets();


            fp.setLabel(objUtl.GetResourceString("SetLanguage"));
            fp.setProgress(6);
            clUtility.setLanguage(m_doc, language);

            fp.setLabel(objUtl.GetResourceString("Saving"));
            fp.setProgress(6);
            saveDrawing(dwgVersion);

            fp.setProgress(7);
            deleteDataFile();


            return true;
        }
    }
}
