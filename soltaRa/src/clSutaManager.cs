/*
 * Builds a multi-sheet drawing from a .knx text file. exec reads the file into a fixed table of 75
 * slot records and one record of project fields. It then copies a template drawing to the output
 * path, opens it and inserts block drawings sheet by sheet, before setting the language, saving
 * and deleting the input file. The sheet-building methods share the cursor m_currentX/m_currentY
 * and the counter m_sheetNumber, which setToNextSheet advances across a grid, so they must run in
 * the order exec calls them. Each sheet gets a frame block, an optional logo and a title block
 * whose attributes come from the project record. Exceptions while creating or saving the drawing
 * are shown in a message box and recorded in a flag read through errorResult().
 */
using System;
using System.Windows.Forms;
using System.Linq;
using System.IO;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using System.Reflection;
using SeldeVia;
using Application = SeldeVia.Application;

namespace soltaRa
{

    /// <summary>
    /// Holds the state of one generation run: the constructor sets it up and a single call to exec
    /// drives it. The cursor and sheet counter are set only by the constructor and setToNextSheet,
    /// so they are not reset between runs.
    /// </summary>
    public class clSutaManager
    {
        // Constants Definition
        const double m_sheetsDistanceX = 450.0;
        /// <summary>
        /// Spacing between sheet origins. setToNextSheet adds 450 to X for the next sheet in a row
        /// and subtracts 330 from Y when it starts a new row, so rows grow downward.
        /// </summary>
        const double m_sheetsDistanceY = 330.0;
        /// <summary>
        /// Origin of sheet 1 and the X that every new row returns to. For example, the first sheet
        /// of the second row lands at (16, 1665).
        /// </summary>
        const double m_baseX = 16.0;
        const double m_baseY = 1995.0;
        /// <summary>
        /// Cursor for the current sheet's origin. Every frame, title and content block of a sheet
        /// is placed relative to it.
        /// </summary>
        double m_currentX;
        double m_currentY;
        /// <summary>
        /// Number of the sheet being drawn. It starts at 1 for the intro sheet, only setToNextSheet
        /// increments it, and it is written to the NUMFOG and NUMFOGSEG title attributes.
        /// </summary>
        int m_sheetNumber;
        /// <summary>
        /// Folder that contains the blocchi subfolder, from which every block drawing and the logo
        /// are loaded.
        /// </summary>
        string m_exeFolder;
        string m_outDrawing;
        string m_inDataFile;
        string m_templateDrawing;
        /// <summary>
        /// When false, InsertLogo adds nothing on any sheet.
        /// </summary>
        bool m_insertLogo;
        Application m_pcadApp;
        Document m_doc;
        clPdf m_objPdf;
        /// <summary>
        /// Set by ceateNewDrawing or saveDrawing when they catch an exception, and never cleared
        /// afterward.
        /// </summary>
        bool m_errorResult;

        // Declare methods
        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        private static extern int GetPrivateProfileString(string Section, string Key, string Default, StringBuilder RetVal, int Size, string FilePath);


        // Local Variables
        List<string> m_dataLines = new List<string>();
        List<clSheet> m_Sheets = new List<clSheet>();
        /// <summary>
        /// loadDataFile fills this with 75 records whose INDEX equals their position, so slot
        /// numbers in the data file address m_Pnlt directly.
        /// </summary>
        List<clPNLT> m_Pnlt = new List<clPNLT>();
        /// <summary>
        /// Project-wide fields. loadDataFile replaces this with a fresh instance, so values from an
        /// earlier load cannot carry over.
        /// </summary>
        clPRJD m_Prjd = new clPRJD();

        // inner class rappresenting the PNLT section of the file .knx
        private class clPNLT
        {
            /// <summary>
            /// Slot number, equal to the record's position in m_Pnlt. ceateSchSheets uses it to
            /// build connector block names.
            /// </summary>
            public int INDEX;
            /// <summary>
            /// Horizontal offset read from UTABLKS.INI for MAIN_BLK when POSIZIONE is parsed. It is
            /// 0 when POSIZIONE names no block.
            /// </summary>
            public double MOVE_X;
            public string SIGLA01 = "";
            public string SIGLA02 = "";
            public string SIGLA03 = "";
            public string COD01 = "";
            public string COD02 = "";
            public string COD03 = "";
            public string DESC_ESTESA = "";
            public string POSIZIONE = "";
            /// <summary>
            /// First and second parts of a POSIZIONE value "main;conn". An empty MAIN_BLK makes
            /// ceateSchSheets insert a SutaConn block for the slot instead.
            /// </summary>
            public string MAIN_BLK = "";
            public string CONN_BLK = "";
            /// <summary>
            /// Raw "AO;DO;AI;DI;PL" string taken from a three-part POSIZIONE key. It is applied
            /// only when it splits into exactly five values.
            /// </summary>
            public string CONN_BLK_VALUES = "";
            /// <summary>
            /// Copied unchanged into the MOLTIPLICATORE attribute of the main block.
            /// </summary>
            public string MOLTIPLICATORE = "";

            /// <summary>
            /// All text fields start as empty strings, and every consumer in this class treats an
            /// empty string as not set.
            /// </summary>
            public clPNLT(int index)
            {
                INDEX = index;
            }
        }

        // inner class rappresenting the PRJD section of the file .knx
        private class clPRJD
        {
            /// <summary>
            /// loadDataFile fills this with the file name part of the output path, for example
            /// abc.dwg for a path ending in \abc.dwg, and title blocks show it as FILE.
            /// </summary>
            public string NOME_FILE = "";      // Not in the file but calculated
            public string NOME_PROGETTO = "";
            public string RIF_PROGETTO = "";
            public string CLIENTE = "";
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
            public string CLIENTE2 = "";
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
            /// <summary>
            /// Read from the key INTESTAZIONE1 and written back to block attributes named
            /// INTESTAZIONE1.
            /// </summary>
            public string INTESTAZIONE = "";
            public string INTESTAZIONE2 = "";
            public string INTESTAZIONE3 = "";
            public string INTESTAZIONE4 = "";
            /// <summary>
            /// Semicolon-separated list. The part of each item before any ':' names a block
            /// drawing, and ceateTipicSheets gives each non-empty item its own sheet.
            /// </summary>
            public string SCHEMI_TIPICI = "";
            /// <summary>
            /// The TOT_ values come from TOT_xx keys found outside the .PRJD section, and
            /// ceateSchSheets writes them into the PID_BASE_UTA block.
            /// </summary>
            public string TOT_AI = "";
            public string TOT_DI = "";
            public string TOT_AO = "";
            public string TOT_DO = "";
            public string TOT_PL = "";
        }

        /// <summary>
        /// Slot whose MAIN_BLK decides offsets in ceateSchSheets. While this slot has no main block
        /// the INI offsets are applied; once it has one, every offset is 0.
        /// </summary>
        private const int m_INDEX_CONDITIONAL = 50;
        /// <summary>
        /// Copies project fields into a block's attributes, skipping empty fields so this method
        /// leaves those attributes untouched. Some names differ between record and block:
        /// NOME_PROGETTO goes to IMPIANTO, CLIENTE to CLIENTE1 and IMPIANTO_MONTE to Q_IMP_MONTE1.
        /// </summary>
        private void compileSheetInfos(BlockInsert blk)
        {
            clUtility objUtil = new clUtility();

            if (m_Prjd.NOME_FILE != "") { objUtil.setAttributeInBlock(blk, "FILE", m_Prjd.NOME_FILE); }
            if (m_Prjd.PROGETTO != "") { objUtil.setAttributeInBlock(blk, "PROGETTO", m_Prjd.PROGETTO); }
            if (m_Prjd.ARCHIVIO != "") { objUtil.setAttributeInBlock(blk, "ARCHIVIO", m_Prjd.ARCHIVIO); }
            if (m_Prjd.DATA_CREAZIONE != "") { objUtil.setAttributeInBlock(blk, "DATA", m_Prjd.DATA_CREAZIONE); }
            if (m_Prjd.DISEGNATORE != "") { objUtil.setAttributeInBlock(blk, "DISEGNATORE", m_Prjd.DISEGNATORE); }
            if (m_Prjd.CLIENTE != "") { objUtil.setAttributeInBlock(blk, "CLIENTE1", m_Prjd.CLIENTE); }
            if (m_Prjd.CLIENTE2 != "") { objUtil.setAttributeInBlock(blk, "CLIENTE2", m_Prjd.CLIENTE2); }
            if (m_Prjd.INTESTAZIONE != "") { objUtil.setAttributeInBlock(blk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE); }
            if (m_Prjd.INTESTAZIONE2 != "") { objUtil.setAttributeInBlock(blk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2); }
            if (m_Prjd.INTESTAZIONE3 != "") { objUtil.setAttributeInBlock(blk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3); }
            if (m_Prjd.INTESTAZIONE4 != "") { objUtil.setAttributeInBlock(blk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4); }
            if (m_Prjd.NOME_PROGETTO != "") { objUtil.setAttributeInBlock(blk, "IMPIANTO", m_Prjd.NOME_PROGETTO); }
            if (m_Prjd.NOME_PROGETTO2 != "") { objUtil.setAttributeInBlock(blk, "IMPIANTO2", m_Prjd.NOME_PROGETTO2); }
            if (m_Prjd.TAVOLA != "") { objUtil.setAttributeInBlock(blk, "TAVOLA", m_Prjd.TAVOLA); }
            if (m_Prjd.COMMITTENTE != "") { objUtil.setAttributeInBlock(blk, "COMMITTENTE1", m_Prjd.COMMITTENTE); }
            if (m_Prjd.COMMITTENTE2 != "") { objUtil.setAttributeInBlock(blk, "COMMITTENTE2", m_Prjd.COMMITTENTE2); }
            if (m_Prjd.COMMITTENTE3 != "") { objUtil.setAttributeInBlock(blk, "COMMITTENTE3", m_Prjd.COMMITTENTE3); }
            if (m_Prjd.COMMESSA != "") { objUtil.setAttributeInBlock(blk, "COMMESSA1", m_Prjd.COMMESSA); }
            if (m_Prjd.COMMESSA2 != "") { objUtil.setAttributeInBlock(blk, "COMMESSA2", m_Prjd.COMMESSA2); }
            if (m_Prjd.COMMESSA3 != "") { objUtil.setAttributeInBlock(blk, "COMMESSA3", m_Prjd.COMMESSA3); }
            if (m_Prjd.IMPIANTO_MONTE != "") { objUtil.setAttributeInBlock(blk, "Q_IMP_MONTE1", m_Prjd.IMPIANTO_MONTE); }
            if (m_Prjd.IMPIANTO_MONTE2 != "") { objUtil.setAttributeInBlock(blk, "Q_IMP_MONTE2", m_Prjd.IMPIANTO_MONTE2); }
        }
        /// <summary>
        /// Advances to the next sheet and moves the cursor so that sheets form rows of five below
        /// the intro sheet. Starting from the constructor's state (sheet 1 at 16,1995), sheet 2
        /// opens a new row at (16,1665). Sheets 3 to 6 step right to X 466, 916, 1366 and 1816.
        /// Sheet 7 starts the next row because (7-1)%5 is 1, as do sheets 12, 17 and so on.
        /// </summary>
        private bool setToNextSheet(bool isIntroSheet)
        {

            // This sub update the current position of the destination drawing

            m_sheetNumber++;

            // With isIntroSheet true, sheet 2 would stay on the first row beside sheet 1. Every
            // call in this class passes false.
            if (m_sheetNumber == 2 & isIntroSheet)
            {
                // attenzione : non va a capo solo per gli schemi seguenti alla tavola 1
                m_currentX += m_sheetsDistanceX;
            }
            else if (m_sheetNumber == 2)
            {
                // new line
                m_currentX = m_baseX;
                m_currentY -= m_sheetsDistanceY;
            }
            else if (m_sheetNumber > 5 & (m_sheetNumber - 1) % 5 == 1)
            {
                // new line
                m_currentX = m_baseX;
                m_currentY -= m_sheetsDistanceY;
            }
            else
            {
                // Any other sheet number stays on the current row, one spacing to the right.
                m_currentX += m_sheetsDistanceX;
            }

            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Removes the input .knx file. Any exception from File.Delete is swallowed and true is
        /// returned regardless, so an error while deleting does not stop exec.
        /// </summary>
        private bool deleteDataFile()
        {
            // This function deletes the temporary file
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
        /// Looks up blkname in the MOVEX section of UTABLKS.INI, next to the running assembly,
        /// through GetPrivateProfileString. Its default "0" makes a missing key or file yield 0.
        /// Commas become dots before invariant parsing, so an entry written 12,5 returns 12.5.
        /// </summary>
        private double readUTABLKSVAlue(string blkname)
        {

            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\UTABLKS.INI";

            // Values longer than the 255-character buffer come back truncated.
            StringBuilder temp = new StringBuilder(255);
            GetPrivateProfileString("MOVEX", blkname, "0", temp, 255, path);
            return Convert.ToDouble(temp.ToString().Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// Parses the .knx file line by line into m_Prjd and the 75 m_Pnlt slots, and keeps every
        /// raw line in m_dataLines. A line starting with .PRJD switches to project-field parsing
        /// and one starting with .PLNT switches back; lines before either marker are parsed as slot
        /// data. Only lines containing '=' carry data. This must run before the sheet methods,
        /// which index m_Pnlt at slots 0 and 50.
        /// </summary>
        private bool loadDataFile()
        {

            // Declarative
            string actualLine;
            string varName;
            string varValue;
            int pos;
            int toolnm;
            string attribName;
            bool isPRJD;

            // Setup
            m_dataLines.Clear();
            m_Pnlt.Clear();
            m_Prjd = new clPRJD();
            isPRJD = false;

            // Populate the m_Pnlt list
            for (int i = 0; i < 75; i++)
            {
                // Slots 0 to 74 are created up front, so data keys can assign to m_Pnlt[n] in any
                // order without growing the list.
                m_Pnlt.Add(new clPNLT(i));
            }

            // Computed rather than read, so it always reflects the output path given to the
            // constructor.
            m_Prjd.NOME_FILE = Path.GetFileName(m_outDrawing);

            // Open the knx file needed for the make of this drawing
            StreamReader sr = new StreamReader(m_inDataFile, System.Text.Encoding.UTF8);
            // Peek returns -1 at the end of the stream, which ends the loop after the last line.
            while (sr.Peek() >= 0)
            {
                actualLine = sr.ReadLine();

                // The Length > 4 guard keeps Substring(0, 5) from throwing on lines shorter than
                // five characters.
                if (actualLine.Length > 4 && actualLine.Substring(0, 5) == @".PRJD")
                {
                    // this variable is used to disambiguate the SIGLA assignments 
                    // because the name fields are the same
                    isPRJD = true;
                }
                if (actualLine.Length > 4 && actualLine.Substring(0, 5) == @".PLNT")
                {
                    // this variable is used to disambiguate the SIGLA assignments 
                    // because the name fields are the same
                    isPRJD = false;
                }

                if (isPRJD)
                {
                    //.PRJD conversion
                    pos = actualLine.IndexOf("=");
                    if (pos > -1)
                    {
                        // The split is at the first '=' only, so CLIENTE=A=B gives varName CLIENTE
                        // and varValue A=B.
                        varName = actualLine.Substring(0, pos);
                        varValue = actualLine.Substring(pos + 1);

                        // Keys are matched case-sensitively and unknown keys are ignored. The key
                        // INTESTAZIONE1 is stored in the field INTESTAZIONE.
                        switch (varName)
                        {
                            case "NOME_PROGETTO":
                                m_Prjd.NOME_PROGETTO = varValue;
                                break;
                            case "RIF_PROGETTO":
                                m_Prjd.RIF_PROGETTO = varValue;
                                break;
                            case "CLIENTE":
                                m_Prjd.CLIENTE = varValue;
                                break;
                            case "CLIENTE2":
                                m_Prjd.CLIENTE2 = varValue;
                                break;
                            case "DATA_CREAZIONE":
                                m_Prjd.DATA_CREAZIONE = varValue;
                                break;
                            case "TENSIONE":
                                m_Prjd.TENSIONE = varValue;
                                break;
                            case "TERRA":
                                m_Prjd.TERRA = varValue;
                                break;
                            case "FREQUENZA":
                                m_Prjd.FREQUENZA = varValue;
                                break;
                            case "COMMITTENTE":
                                m_Prjd.COMMITTENTE = varValue;
                                break;
                            case "COMMITTENTE2":
                                m_Prjd.COMMITTENTE2 = varValue;
                                break;
                            case "COMMITTENTE3":
                                m_Prjd.COMMITTENTE3 = varValue;
                                break;
                            case "COMMESSA":
                                m_Prjd.COMMESSA = varValue;
                                break;
                            case "COMMESSA2":
                                m_Prjd.COMMESSA2 = varValue;
                                break;
                            case "COMMESSA3":
                                m_Prjd.COMMESSA3 = varValue;
                                break;
                            case "NOME_PROGETTO2":
                                m_Prjd.NOME_PROGETTO2 = varValue;
                                break;
                            case "IMPIANTO_MONTE":
                                m_Prjd.IMPIANTO_MONTE = varValue;
                                break;
                            case "IMPIANTO_MONTE2":
                                m_Prjd.IMPIANTO_MONTE2 = varValue;
                                break;
                            case "IN_SBARRE":
                                m_Prjd.IN_SBARRE = varValue;
                                break;
                            case "ICC_SBARRE":
                                m_Prjd.ICC_SBARRE = varValue;
                                break;
                            case "CARPENTERIA":
                                m_Prjd.CARPENTERIA = varValue;
                                break;
                            case "CLASSE_ISOLAMENTO":
                                m_Prjd.CLASSE_ISOLAMENTO = varValue;
                                break;
                            case "IP":
                                m_Prjd.IP = varValue;
                                break;
                            case "PROGETTO":
                                m_Prjd.PROGETTO = varValue;
                                break;
                            case "ARCHIVIO":
                                m_Prjd.ARCHIVIO = varValue;
                                break;
                            case "DISEGNATORE":
                                m_Prjd.DISEGNATORE = varValue;
                                break;
                            case "REVISIONE":
                                m_Prjd.REVISIONE = varValue;
                                break;
                            case "TAVOLA":
                                m_Prjd.TAVOLA = varValue;
                                break;
                            case "INTESTAZIONE1":
                                m_Prjd.INTESTAZIONE = varValue;
                                break;
                            case "INTESTAZIONE2":
                                m_Prjd.INTESTAZIONE2 = varValue;
                                break;
                            case "INTESTAZIONE3":
                                m_Prjd.INTESTAZIONE3 = varValue;
                                break;
                            case "INTESTAZIONE4":
                                m_Prjd.INTESTAZIONE4 = varValue;
                                break;
                            case "SCHEMI_TIPICI":
                                m_Prjd.SCHEMI_TIPICI = varValue;
                                break;
                        }
                    }
                }
                else
                {
                    //.PNLT conversion
                    pos = actualLine.IndexOf("=");
                    if (pos > -1)
                    {
                        varName = actualLine.Substring(0, pos);
                        varValue = actualLine.Substring(pos + 1);


                        string[] keys;
                        // Slot keys are underscore-separated parts, and a name without any '_' is
                        // skipped entirely.
                        keys = varName.Split('_');
                        if (keys.Count() > 1)
                        {
                            // -1 marks keys that target no slot, such as TOT_AI. The switch below
                            // handles those only through m_Prjd.
                            toolnm = -1;
                            attribName = "";
                            // SIGLA and COD keys carry the slot in the second part and the suffix
                            // in the third. For example, SIGLA_03_01 sets SIGLA01 of slot 3 and
                            // COD_12_02 sets COD02 of slot 12.
                            if (keys[0] == "SIGLA" | keys[0] == "COD")
                            {
                                toolnm = System.Convert.ToInt16(keys[1]);
                                attribName = keys[0] + keys[2];
                            }
                            else if (keys[0] == "POSIZIONE" && keys.Count() == 2)
                            {
                                // POSIZIONE_07 carries the block list for slot 7. A three-part
                                // name such as POSIZIONE_07_x carries the connector values
                                // instead, whatever its third part is.
                                toolnm = System.Convert.ToInt16(keys[1]);
                                attribName = keys[0];
                            }
                            else if (keys[0] == "POSIZIONE" && keys.Count() == 3)
                            {
                                toolnm = System.Convert.ToInt16(keys[1]);
                                attribName = "POSIZIONE_VALORI";
                            }
                            else if (keys[0] == "DESC" && keys[1] == "ESTESA")
                            {
                                // DESC_ESTESA_09 has its slot number in the third part, because
                                // DESC_ESTESA itself contains an underscore.
                                toolnm = System.Convert.ToInt16(keys[2]);
                                attribName = "DESC_ESTESA";
                            }
                            else if (keys[0] == "TOT")
                            {
                                // TOT_ keys keep toolnm at -1 and map to TOT_xx. Only TOT_AI,
                                // TOT_DI, TOT_AO, TOT_DO and TOT_PL are stored.
                                attribName = "TOT_" + keys[1];
                            }
                            else if (keys[0] == "NUM" && keys[1] == "FANCOIL")
                            {
                                attribName = keys[0] + "_" + keys[1];
                            }
                            else if (keys[0] == "MOLTIPLICATORE")
                            {
                                toolnm = System.Convert.ToInt16(keys[1]);
                                attribName = keys[0];
                            }

                            // Caso particolare dei moduli di collegamento:
                            // il modulo 524 viene registrato sull'indice 5,
                            // i valori diretti degli indici 24 e 5 vengono ignorati
                            if (toolnm == 524) { toolnm = 5; }
                            else if (toolnm == 24 || toolnm == 5)
                            {
                                // The 524 test runs first, so a remapped 524 key never reaches
                                // this branch. Clearing attribName makes the switch below match
                                // nothing.
                                attribName = "";
                            }

                            // Slot cases write to m_Pnlt[toolnm]. TOT cases write to m_Prjd and do
                            // not touch m_Pnlt.
                            switch (attribName)
                            {
                                case "SIGLA01":
                                    m_Pnlt[toolnm].SIGLA01 = varValue;
                                    break;
                                case "SIGLA02":
                                    m_Pnlt[toolnm].SIGLA02 = varValue;
                                    break;
                                case "SIGLA03":
                                    m_Pnlt[toolnm].SIGLA03 = varValue;
                                    break;
                                case "COD01":
                                    m_Pnlt[toolnm].COD01 = varValue;
                                    break;
                                case "COD02":
                                    m_Pnlt[toolnm].COD02 = varValue;
                                    break;
                                case "COD03":
                                    m_Pnlt[toolnm].COD03 = varValue;
                                    break;
                                case "DESC_ESTESA":
                                    m_Pnlt[toolnm].DESC_ESTESA = varValue;
                                    break;
                                case "POSIZIONE":
                                    // "M1;C1" sets MAIN_BLK to M1, CONN_BLK to C1 and MOVE_X from
                                    // the INI entry M1. "M1" alone leaves CONN_BLK empty. An empty
                                    // value, or one with three or more parts, clears both blocks
                                    // and the offset.
                                    string[] tmp = varValue.Split(';');
                                    m_Pnlt[toolnm].POSIZIONE = varValue;
                                    if (tmp.Count() == 2)
                                    {
                                        m_Pnlt[toolnm].MAIN_BLK = tmp[0];
                                        m_Pnlt[toolnm].CONN_BLK = tmp[1];
                                        m_Pnlt[toolnm].MOVE_X = readUTABLKSVAlue(tmp[0]);
                                    }
                                    else if (tmp.Count() == 1 && tmp[0] != "")
                                    {
                                        m_Pnlt[toolnm].MAIN_BLK = tmp[0];
                                        m_Pnlt[toolnm].CONN_BLK = "";
                                        m_Pnlt[toolnm].MOVE_X = readUTABLKSVAlue(tmp[0]);
                                    }
                                    else
                                    {
                                        m_Pnlt[toolnm].MAIN_BLK = "";
                                        m_Pnlt[toolnm].CONN_BLK = "";
                                        m_Pnlt[toolnm].MOVE_X = 0.0;
                                    }
                                    break;
                                case "POSIZIONE_VALORI":
                                    m_Pnlt[toolnm].CONN_BLK_VALUES = varValue;
                                    break;
                                case "TOT_AI":
                                    m_Prjd.TOT_AI = varValue;
                                    break;
                                case "TOT_DI":
                                    m_Prjd.TOT_DI = varValue;
                                    break;
                                case "TOT_AO":
                                    m_Prjd.TOT_AO = varValue;
                                    break;
                                case "TOT_DO":
                                    m_Prjd.TOT_DO = varValue;
                                    break;
                                case "TOT_PL":
                                    m_Prjd.TOT_PL = varValue;
                                    break;
                                case "MOLTIPLICATORE":
                                    m_Pnlt[toolnm].MOLTIPLICATORE = varValue;
                                    break;
                            }
                        }
                    }
                }
                m_dataLines.Add(actualLine);
            }
            sr.Close();

            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Copies the template over the output path, opens the copy as m_doc and records the
        /// document type through saveDocumentType. All later sheet methods draw into m_doc, so they
        /// depend on this step having succeeded.
        /// </summary>
        private bool ceateNewDrawing()
        {
            // -------------------------------------------------------------------------------
            // This function uses only global variable and returns true at the end has finished 
            // the execution or shows a Message Box Error if gets an exception
            // returns a bool value
            // -------------------------------------------------------------------------------
            clUtility objUtil = new clUtility();
            try
            {
                // Only the copy is opened, so the template file itself is never written. The third
                // argument lets an earlier output file be replaced.
                File.Copy(m_templateDrawing, m_outDrawing, true);

                m_doc = m_pcadApp.Documents.Open(m_outDrawing);

                objUtil.saveDocumentType(m_pcadApp, SheetManagerType.Knx);
            }
            catch (Exception ex)
            {
                // A failure here sets m_errorResult. The method still returns true, exec stops
                // before the later steps, and callers must check errorResult().
                MessageBox.Show("CreateNewDrawing : " + ex.Message);
                m_errorResult = true;
            }

            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Saves m_doc to the output path in the format given by dwgVersion, an integer cast to
        /// FileVersions without any check. An exception shows its message and sets m_errorResult.
        /// exec does not check the flag after this step, so callers read it through errorResult().
        /// </summary>
        private bool saveDrawing(int dwgVersion)
        {
            // -------------------------------------------------------------------------------
            // This function uses only global variable and returns true at the end has finished 
            // the execution or shows a Message Box Error if gets an exception
            // returns a bool value
            // -------------------------------------------------------------------------------
            try
            {
                m_doc.SaveAs(m_outDrawing, (FileVersions)dwgVersion);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                m_errorResult = true;
            }

            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Draws sheet 1 at the starting cursor without calling setToNextSheet, which is why the
        /// constructor sets m_sheetNumber to 1. It places the frame and logo at the cursor, then
        /// two title blocks at one point 16 left of and 305 below it. ATT_PROG_HVAC is filled by
        /// compileSheetInfos, and ATT_TAV_hvac is filled field by field with NUMFOG 1 and NUMFOGSEG
        /// 2 on a fresh instance.
        /// </summary>
        private bool ceateIntroSheets()
        {

            // Declarative
            BlockInsert NewBlkRef;
            Point NewPoint;
            string blkFgIntestazione;
            string blkFgLegenda;
            string blkTavProgettoHvac;
            string blkTavTavolaHvac;
            clUtility objUtil = new clUtility();

            // Setup
            blkFgIntestazione = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\FG_INTESTAZIONE.dwg");
            blkFgLegenda = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\FG_LEGENDA.dwg");
            blkTavProgettoHvac = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\ATT_PROG_HVAC.dwg");
            blkTavTavolaHvac = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\ATT_TAV_hvac.dwg");

            // Primo foglio

            NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);

            NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkFgIntestazione, 1, 1, 1, 0);

            //Insert Logo
            InsertLogo(NewPoint);

            NewPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);
            NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkTavProgettoHvac, 1, 1, 1, 0);
            compileSheetInfos(NewBlkRef);


            // Inserted at the same point as the previous block. Unlike in compileSheetInfos, the
            // attributes after IMPIANTO are written even when they are empty.
            NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkTavTavolaHvac, 1, 1, 1, 0);

            if (m_Prjd.NOME_PROGETTO != "") { objUtil.setAttributeInBlock(NewBlkRef, "IMPIANTO", m_Prjd.NOME_PROGETTO); }
            objUtil.setAttributeInBlock(NewBlkRef, "NUMFOG", m_sheetNumber.ToString());
            objUtil.setAttributeInBlock(NewBlkRef, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
            objUtil.setAttributeInBlock(NewBlkRef, "FILE", m_Prjd.NOME_FILE);
            objUtil.setAttributeInBlock(NewBlkRef, "PROGETTO", m_Prjd.PROGETTO);
            objUtil.setAttributeInBlock(NewBlkRef, "ARCHIVIO", m_Prjd.ARCHIVIO);
            objUtil.setAttributeInBlock(NewBlkRef, "DISEGNATORE", m_Prjd.DISEGNATORE);
            objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE1", m_Prjd.CLIENTE);
            objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE2", m_Prjd.CLIENTE2);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
            objUtil.setAttributeInBlock(NewBlkRef, "DATA", m_Prjd.DATA_CREAZIONE);

            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Lists every slot that has any SIGLA, COD or DESC_ESTESA value as one TAB_DESC_L row,
        /// with 22 rows per sheet. Each sheet opens with setToNextSheet, frame, logo, title block
        /// and a TAB_DESC header. Slots with none of these values produce no row, and if no slot
        /// qualifies no sheet is added. It always returns 0.
        /// </summary>
        private int createTableSheet(string basePath, clUtility objUtil)
        {
            // Declarative
            int retVal;
            double basePX;
            double basePY;
            Point NewPoint;
            BlockInsert NewBlkRef;
            int count;
            string fullBlkName;
            string blkFgIntestazione;
            string blkTavTavolaHvac;

            // Setup
            retVal = 0;
            basePX = 0.0;
            basePY = 0.0;

            blkFgIntestazione = basePath + "FG_INTESTAZIONE.dwg";
            blkTavTavolaHvac = basePath + "ATT_TAV_hvac.dwg";
            fullBlkName = "";

            //create all the tab_desc sheets
            count = 1;
            foreach (clPNLT v in m_Pnlt)
            {
                if (v.SIGLA01 != "" || v.SIGLA02 != "" || v.SIGLA03 != "" || v.COD01 != "" || v.COD02 != "" || v.COD03 != "" || v.DESC_ESTESA != "")
                {
                    // A new sheet starts when count is 1, 23, 45 and so on. With 30 qualifying
                    // slots, rows 1 to 22 go on one sheet and rows 23 to 30 on the next.
                    if ((count == 1 || (count - 1) % 22 == 0))
                    {
                        setToNextSheet(false);

                        NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkFgIntestazione, 1, 1, 1, 0);

                        //Insert Logo
                        InsertLogo(NewPoint);


                        NewPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);

                        NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkTavTavolaHvac, 1, 1, 1, 0);
                        objUtil.setAttributeInBlock(NewBlkRef, "IMPIANTO", m_Prjd.NOME_PROGETTO);
                        objUtil.setAttributeInBlock(NewBlkRef, "NUMFOG", (m_sheetNumber).ToString());
                        objUtil.setAttributeInBlock(NewBlkRef, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                        objUtil.setAttributeInBlock(NewBlkRef, "FILE", m_Prjd.NOME_FILE);
                        objUtil.setAttributeInBlock(NewBlkRef, "PROGETTO", m_Prjd.PROGETTO);
                        objUtil.setAttributeInBlock(NewBlkRef, "ARCHIVIO", m_Prjd.ARCHIVIO);
                        objUtil.setAttributeInBlock(NewBlkRef, "DISEGNATORE", m_Prjd.DISEGNATORE);
                        objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE1", m_Prjd.CLIENTE);
                        objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE2", m_Prjd.CLIENTE2);
                        objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                        objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                        objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                        objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
                        objUtil.setAttributeInBlock(NewBlkRef, "DATA", m_Prjd.DATA_CREAZIONE);

                        fullBlkName = basePath + "TAB_DESC.dwg";

                        // table header
                        NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        // The header and the first row share the sheet origin, and later rows move
                        // down from there.
                        NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, fullBlkName, 1, 1, 1, 0);

                        // save this point as base for next iteration
                        basePX = m_currentX;
                        basePY = m_currentY;
                    }


                    fullBlkName = basePath + "TAB_DESC_L.dwg";

                    // inner tab_desc - line
                    NewPoint = m_pcadApp.Library.CreatePoint(basePX, basePY);
                    NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, fullBlkName, 1, 1, 1, 0);

                    objUtil.setAttributeInBlock(NewBlkRef, "COD_01", v.COD01);
                    objUtil.setAttributeInBlock(NewBlkRef, "COD_02", v.COD02);
                    objUtil.setAttributeInBlock(NewBlkRef, "COD_03", v.COD03);
                    objUtil.setAttributeInBlock(NewBlkRef, "SIGLA_01", v.SIGLA01);
                    objUtil.setAttributeInBlock(NewBlkRef, "SIGLA_02", v.SIGLA02);
                    objUtil.setAttributeInBlock(NewBlkRef, "SIGLA_03", v.SIGLA03);
                    objUtil.setAttributeInBlock(NewBlkRef, "DESC_ESTESA", v.DESC_ESTESA);

                    // Each row steps 9.9 down, so the 22nd row of a sheet lands 207.9 below the
                    // origin.
                    basePY += -9.9;

                    count++;
                }
            }

            // By return a value we can easy simplify code into the caller
            return retVal;
        }
        /// <summary>
        /// Produces the table sheets first, then one scheme sheet with a title block on which all
        /// 75 slots are drawn, and finally a PID_BASE_UTA block with the TOT_ totals at that
        /// sheet's origin. A slot with MAIN_BLK gets that block, plus an optional connection block
        /// placed from the main block's PUNTO0 attribute. A slot without MAIN_BLK gets a SutaConn
        /// block chosen by slot number. A missing main or connection block file is reported by
        /// message box; a missing SutaConn file is silently skipped.
        /// </summary>
        private bool ceateSchSheets()
        {
            // Declarative
            string basePath;

            string blkFgIntestazione;
            string blkTavTavolaHvac;

            string fullBlkName;
            string blkNameConn;

            string indexStr;

            BlockInsert NewBlkRef;
            Point NewPoint;

            double baseMoveX;

            double XMove;
            double YMove;

            System.Globalization.NumberFormatInfo ci;

            string symPos;
            int コロン;

            int indexPNLT;
            int indexPNLTSuta;

            // Setup
            basePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\");

            blkFgIntestazione = basePath + "FG_INTESTAZIONE.dwg";
            blkTavTavolaHvac = basePath + "ATT_TAV_hvac.dwg";


            fullBlkName = "";
            blkNameConn = "";

            // The '.' decimal separator makes PUNTO0 coordinates parse the same way on any machine
            // culture, after commas are replaced.
            ci = new System.Globalization.NumberFormatInfo();
            ci.NumberDecimalSeparator = ".";

            clUtility objUtil = new clUtility();

            // Partenza con la creazione delle schede tabella
            createTableSheet(basePath, objUtil);

            setToNextSheet(false);

            NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);

            NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkFgIntestazione, 1, 1, 1, 0);

            //Insert Logo
            InsertLogo(NewPoint);

            NewPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);

            NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkTavTavolaHvac, 1, 1, 1, 0);
            objUtil.setAttributeInBlock(NewBlkRef, "IMPIANTO", m_Prjd.NOME_PROGETTO);
            objUtil.setAttributeInBlock(NewBlkRef, "NUMFOG", m_sheetNumber.ToString());
            objUtil.setAttributeInBlock(NewBlkRef, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
            objUtil.setAttributeInBlock(NewBlkRef, "FILE", m_Prjd.NOME_FILE);
            objUtil.setAttributeInBlock(NewBlkRef, "PROGETTO", m_Prjd.PROGETTO);
            objUtil.setAttributeInBlock(NewBlkRef, "ARCHIVIO", m_Prjd.ARCHIVIO);
            objUtil.setAttributeInBlock(NewBlkRef, "DISEGNATORE", m_Prjd.DISEGNATORE);
            objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE1", m_Prjd.CLIENTE);
            objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE2", m_Prjd.CLIENTE2);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
            objUtil.setAttributeInBlock(NewBlkRef, "DATA", m_Prjd.DATA_CREAZIONE);

            indexPNLT = 0;
            foreach (clPNLT v in m_Pnlt)
            {
                // Offsets apply only while slot 50 has no main block; as soon as it has one, every
                // slot is drawn with offset 0.
                if (m_Pnlt[m_INDEX_CONDITIONAL].MAIN_BLK == "")
                {
                    baseMoveX = v.MOVE_X;
                }
                else
                {
                    baseMoveX = 0.0;
                }

                if (v.MAIN_BLK != "")
                {
                    // Block names are file names without extension under blocchi. For example,
                    // MAIN_BLK X01 resolves to X01.dwg in that folder.
                    fullBlkName = basePath + v.MAIN_BLK + ".dwg";
                    if (File.Exists(fullBlkName))
                    {
                        NewPoint = m_pcadApp.Library.CreatePoint(m_currentX + baseMoveX, m_currentY);
                        NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, fullBlkName, 1, 1, 1, 0);
                        // MOLTIPLICATORE is written even when empty; SIGLA_01 only when it is set.
                        objUtil.setAttributeInBlock(NewBlkRef, "MOLTIPLICATORE", v.MOLTIPLICATORE);
                        if (v.SIGLA01 != "") { objUtil.setAttributeInBlock(NewBlkRef, "SIGLA_01", v.SIGLA01); }

                    }
                    else
                    {
                        MessageBox.Show(objUtil.GetResourceString("ErrorInsertIn", (new string[] { fullBlkName })));
                    }

                    // posizionamento del modulo di connessione uta
                    if (v.CONN_BLK != "")
                    {
                        YMove = 0.0;
                        XMove = 0.0;
                        // PUNTO0 holds "x:y" relative to the main block's insertion point, and the
                        // Y part is negated. For example, "12,5:30" gives XMove 12.5 and YMove
                        // -30, placing the connection block 12.5 right of and 30 below that point.
                        // Without a ':' no connection block is inserted.
                        symPos = objUtil.getAttributeValueInBlock(NewBlkRef, "PUNTO0");
                        コロン = symPos.IndexOf(":");
                        if (コロン > -1)
                        {
                            XMove = System.Convert.ToDouble(symPos.Substring(0, コロン).Replace(',', '.'), ci);
                            YMove = System.Convert.ToDouble(symPos.Substring(コロン + 1).Replace(',', '.'), ci) * -1;

                            fullBlkName = basePath + v.CONN_BLK + ".dwg";
                            if (File.Exists(fullBlkName))
                            {
                                NewPoint = m_pcadApp.Library.CreatePoint(m_currentX + XMove + baseMoveX, m_currentY + YMove);
                                NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, fullBlkName, 1, 1, 1, 0);

                                if (v.CONN_BLK_VALUES != "")
                                {
                                    // assegnamento dell'attributo corretto
                                    string[] vals = v.CONN_BLK_VALUES.Split(';');
                                    // Values map by position to AO, DO, AI, DI and PL. Any other
                                    // count leaves those attributes as the block defines them.
                                    if (vals.Count() == 5)
                                    {
                                        objUtil.setAttributeInBlock(NewBlkRef, "AO", vals[0]);
                                        objUtil.setAttributeInBlock(NewBlkRef, "DO", vals[1]);
                                        objUtil.setAttributeInBlock(NewBlkRef, "AI", vals[2]);
                                        objUtil.setAttributeInBlock(NewBlkRef, "DI", vals[3]);
                                        objUtil.setAttributeInBlock(NewBlkRef, "PL", vals[4]);
                                    }
                                }
                            }
                            else
                            {
                                MessageBox.Show(objUtil.GetResourceString("ErrorInsertIn", (new string[] { fullBlkName })));
                            }
                        }
                    }
                }
                else
                {

                    fullBlkName = "";

                    // indice del modulo di connessione: l'indice 5 corrisponde al blocco 524
                    indexPNLTSuta = v.INDEX;
                    if (v.INDEX == 5) { indexPNLTSuta = 524; }
                    // D2 pads the number to at least two digits: slot 3 gives SutaConn03, slot 12
                    // gives SutaConn12, and slot 5 becomes SutaConn524.
                    indexStr = indexPNLTSuta.ToString("D2");

                    blkNameConn = basePath + "SutaConn" + indexStr;

                    // connettori che non richiedono adattamenti
                    if (m_Pnlt[0].MAIN_BLK == "")
                    {
                        // While slot 0 has no main block, the _00 variant such as
                        // SutaConn03_00.dwg is preferred. The code falls back to SutaConn03.dwg
                        // when that file is absent.
                        fullBlkName = blkNameConn + "_00";
                    }

                    if (fullBlkName == "" || !File.Exists(fullBlkName + ".dwg"))
                    {
                        fullBlkName = blkNameConn;
                    }

                    fullBlkName = fullBlkName + ".dwg";

                    // Slot 24 never gets a connector block. The INI key for the offset uses the
                    // same padded name, for example SutaConn03.
                    if (File.Exists(fullBlkName) && v.INDEX != 24)
                    {
                        if (m_Pnlt[m_INDEX_CONDITIONAL].MAIN_BLK == "")
                        {
                            // lettura spostamento orizzontele del modulo di connessione
                            baseMoveX = readUTABLKSVAlue("SutaConn" + indexStr);
                        }
                        else
                        {
                            baseMoveX = 0.0;
                        }

                        NewPoint = m_pcadApp.Library.CreatePoint(m_currentX + baseMoveX, m_currentY);
                        NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, fullBlkName, 1, 1, 1, 0);
                    }
                }

                indexPNLT++;
            }
            // The base block goes at the scheme sheet's origin after all slots, carrying the TOT_
            // values read from the data file.
            fullBlkName = basePath + "PID_BASE_UTA.dwg";
            NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, fullBlkName, 1, 1, 1, 0);
            objUtil.setAttributeInBlock(NewBlkRef, "TOT_AI", m_Prjd.TOT_AI);
            objUtil.setAttributeInBlock(NewBlkRef, "TOT_DI", m_Prjd.TOT_DI);
            objUtil.setAttributeInBlock(NewBlkRef, "TOT_AO", m_Prjd.TOT_AO);
            objUtil.setAttributeInBlock(NewBlkRef, "TOT_DO", m_Prjd.TOT_DO);
            objUtil.setAttributeInBlock(NewBlkRef, "TOT_PL", m_Prjd.TOT_PL);


            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Gives each non-empty item of SCHEMI_TIPICI its own sheet with frame, logo and title
        /// block, then inserts the block named by the item's part before ':'. For example,
        /// "T01:a;;T02" yields two sheets holding T01.dwg and T02.dwg, and an empty SCHEMI_TIPICI
        /// adds none. A missing block file is reported, but its sheet frame and title block are
        /// still drawn.
        /// </summary>
        private bool ceateTipicSheets()
        {

            // Declarative
            string basePath;

            string blkFgIntestazione;
            string blkTavTavolaHvac;

            string fullBlkName;

            BlockInsert NewBlkRef;
            Point NewPoint;
            clUtility objUtil = new clUtility();

            // Setup
            basePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\");

            blkFgIntestazione = basePath + "FG_INTESTAZIONE.dwg";
            blkTavTavolaHvac = basePath + "ATT_TAV_hvac.dwg";

            fullBlkName = "";

            string[] shTypes;
            shTypes = m_Prjd.SCHEMI_TIPICI.Split(';');

            foreach (string v in shTypes)
            {
                if (v != "")
                {
                    fullBlkName = v.Split(':')[0];

                    // inserimento del titoloo BLOCCHI_sx002	
                    setToNextSheet(false);
                    NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                    NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkFgIntestazione, 1, 1, 1, 0);

                    //Insert Logo
                    InsertLogo(NewPoint);

                    NewPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);

                    NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkTavTavolaHvac, 1, 1, 1, 0);
                    objUtil.setAttributeInBlock(NewBlkRef, "IMPIANTO", m_Prjd.NOME_PROGETTO);
                    objUtil.setAttributeInBlock(NewBlkRef, "NUMFOG", m_sheetNumber.ToString());
                    objUtil.setAttributeInBlock(NewBlkRef, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                    objUtil.setAttributeInBlock(NewBlkRef, "FILE", m_Prjd.NOME_FILE);
                    objUtil.setAttributeInBlock(NewBlkRef, "PROGETTO", m_Prjd.PROGETTO);
                    objUtil.setAttributeInBlock(NewBlkRef, "ARCHIVIO", m_Prjd.ARCHIVIO);
                    objUtil.setAttributeInBlock(NewBlkRef, "DISEGNATORE", m_Prjd.DISEGNATORE);
                    objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE1", m_Prjd.CLIENTE);
                    objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE2", m_Prjd.CLIENTE2);
                    objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                    objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                    objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                    objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
                    objUtil.setAttributeInBlock(NewBlkRef, "DATA", m_Prjd.DATA_CREAZIONE);

                    // Tavole
                    fullBlkName = basePath + fullBlkName + ".dwg";
                    if (File.Exists(fullBlkName))
                    {

                        NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, fullBlkName, 1, 1, 1, 0);
                    }
                    else
                    {
                        MessageBox.Show(objUtil.GetResourceString("ErrorInsertIn", (new string[] { fullBlkName })));
                    }
                }
            }
            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Appends five sheets that use the FG_TOPO frame instead of FG_INTESTAZIONE, each with
        /// logo and title block. The last of them writes "-" as NUMFOGSEG, since exec adds no sheet
        /// after this step.
        /// </summary>
        private bool ceateFreeSheets()
        {
            // Declarative
            string basePath;

            string blkFgTopo;
            string blkTavTavolaHvac;

            BlockInsert NewBlkRef;
            Point NewPoint;
            clUtility objUtil = new clUtility();

            // Setup
            basePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\");

            blkFgTopo = basePath + "FG_TOPO.dwg";
            blkTavTavolaHvac = basePath + "ATT_TAV_hvac.dwg";


            int totalSheet = 5;
            for (int i = 1, loopTo = totalSheet; i <= loopTo; i++)
            {
                setToNextSheet(false);

                NewPoint = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkFgTopo, 1, 1, 1, 0);

                //Insert Logo
                InsertLogo(NewPoint);

                NewPoint = m_pcadApp.Library.CreatePoint(m_currentX - 16, m_currentY - 305);

                NewBlkRef = m_doc.ModelSpace.InsertBlock(NewPoint, blkTavTavolaHvac, 1, 1, 1, 0);
                objUtil.setAttributeInBlock(NewBlkRef, "IMPIANTO", m_Prjd.NOME_PROGETTO);
                objUtil.setAttributeInBlock(NewBlkRef, "NUMFOG", m_sheetNumber.ToString());
                if (i < totalSheet)
                {
                    objUtil.setAttributeInBlock(NewBlkRef, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                }
                else
                {
                    objUtil.setAttributeInBlock(NewBlkRef, "NUMFOGSEG", "-");
                }
                objUtil.setAttributeInBlock(NewBlkRef, "FILE", m_Prjd.NOME_FILE);
                objUtil.setAttributeInBlock(NewBlkRef, "PROGETTO", m_Prjd.PROGETTO);
                objUtil.setAttributeInBlock(NewBlkRef, "ARCHIVIO", m_Prjd.ARCHIVIO);
                objUtil.setAttributeInBlock(NewBlkRef, "DISEGNATORE", m_Prjd.DISEGNATORE);
                objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE1", m_Prjd.CLIENTE);
                objUtil.setAttributeInBlock(NewBlkRef, "CLIENTE2", m_Prjd.CLIENTE2);
                objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                objUtil.setAttributeInBlock(NewBlkRef, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
                objUtil.setAttributeInBlock(NewBlkRef, "DATA", m_Prjd.DATA_CREAZIONE);
            }
            // By return a value we can easy simplify code into the caller
            return true;
        }
        /// <summary>
        /// Places the logo block 5 left of and 292 below the given frame origin, but only when
        /// logos were requested and the logo drawing exists; otherwise it does nothing.
        /// </summary>
        private void InsertLogo(Point ptTitleBlock)
        {
            string logoName = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\blocchi\__LOGO_PERS__.dwg");
            if (m_insertLogo && File.Exists(logoName))
            {
                Point NewPoint = m_pcadApp.Library.CreatePoint(ptTitleBlock.x - 5, ptTitleBlock.y - 292);
                m_doc.ModelSpace.InsertBlock(NewPoint, logoName, 1, 1, 1, 0);
            }
        }

        /// <summary>
        /// True once ceateNewDrawing or saveDrawing has caught an exception. exec returns true
        /// either way, so this is how callers detect failure.
        /// </summary>
        public bool errorResult()
        {
            return m_errorResult;
        }

        /// <summary>
        /// After exec, this is the number of the last sheet drawn. For example: intro 1, two table
        /// sheets 2 and 3, scheme 4, two SCHEMI_TIPICI sheets 5 and 6, and free sheets 7 to 11 give
        /// 11.
        /// </summary>
        public int getLastValidSheetNum()
        {
            return m_sheetNumber;
        }

        /// <summary>
        /// Only stores settings and places the cursor at the first sheet's origin; no file or
        /// drawing is touched until exec. The template is looked up as Blocchi\SutaTemplate.dwg
        /// under basePath.
        /// </summary>
        public clSutaManager(Application cadapp, clPdf objPdf, string basePath, string inKnx, string outDwg, bool insLogo)
        {
            m_pcadApp = cadapp;
            m_exeFolder = basePath;
            m_outDrawing = outDwg;
            m_inDataFile = inKnx;
            m_objPdf = objPdf;

            m_templateDrawing = clUtility.Conver_BlocchiToCAD(m_exeFolder + @"\Blocchi\SutaTemplate.dwg");
            m_currentX = m_baseX;
            m_currentY = m_baseY;

            m_sheetNumber = 1;
            m_insertLogo = insLogo;
        }



        // This is the Main function where all the stuffs start
        public bool exec(FormProgress fp, int dwgVersion, int language)
        {
            clUtility objUtil = new clUtility();

            // Load data from file .knx into global variable
            fp.setProgress(1);
            fp.setLabel(objUtil.GetResourceString("DataLoad"));
            // Must come before every drawing step, because they all read m_Pnlt and m_Prjd.
            loadDataFile();
            // Make a new drawing
            fp.setProgress(2);
            fp.setLabel(objUtil.GetResourceString("MakeNewDrawing"));
            ceateNewDrawing();
            // If the drawing could not be created, exec stops before any step touches m_doc, and
            // the .knx file is then not deleted.
            if (m_errorResult) { return true; }
            // Create All the Intro Sheets
            fp.setProgress(3);
            fp.setLabel(objUtil.GetResourceString("MakeIntro"));
            // The intro sheet comes first because it draws sheet 1 at the starting cursor. Each
            // later step advances from where the previous one stopped.
            ceateIntroSheets();
            // Create All the Shceme Sheets
            fp.setProgress(4);
            fp.setLabel(objUtil.GetResourceString("MakeScheme"));
            ceateSchSheets();
            // Create All the Tipic Sheets
            fp.setProgress(4);
            fp.setLabel(objUtil.GetResourceString("MakeTip"));
            ceateTipicSheets();
            fp.setProgress(5);
            fp.setLabel(objUtil.GetResourceString("MakeFree"));
            ceateFreeSheets();

            fp.setLabel(objUtil.GetResourceString("SetLanguage"));
            fp.setProgress(6);
            // The language is applied to the whole document after all sheets exist and before
            // saving.
            clUtility.setLanguage(m_doc, language);
            // Save drawing to file
            fp.setLabel(objUtil.GetResourceString("Saving"));
            fp.setProgress(6);
            // A save exception only sets the flag, and the data file is deleted afterward
            // regardless.
            saveDrawing(dwgVersion);

            fp.setProgress(7);
            // Delete temporary file .knx
            deleteDataFile();

            // Always true; failures are read from errorResult().
            return true;
        }
    }
}
