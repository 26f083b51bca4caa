using System;
using System.Collections.Generic;
using System.Text;
using SeldeVia;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Globalization;
using System.Linq;


namespace soltaRa
{
    public class clSctManager
    {
        // Costanti
        private const double m_sheetsDistanceX = 450.0;   // Differenza X tra due fogli
        private const double m_sheetsDistanceY = 330.0;   // Differenza Y tra due righe di fogli
        private const double m_sheetsWidthX    = 410.0;   // Larghezza utilizzabile per le tavole
        private const double m_baseX           =  16.0;   // X base di partenza del disegno
        private const double m_baseY           =1995.0;   // Y base di partenza del disegno

        private double m_currentX;                        // X di partenza della tavola
        private double m_currentY;                        // Y di partenza della tavola
        private int m_sheetNumber;                        // Numero foglio corrente
        private string m_exeFolder;                       // Cartella degli eseguibili
        private string m_outDrawing;                      // File disegno da creare
        private string m_inDataFile;                      // File di interscambio dal quale prelevare i dati
        private string m_templateDrawing;                 // File disegno del template
        private List<string> m_dataLines = new List<string>(); // Righe del file dati
        private bool m_insertLogo;
        private List<clSheet> m_Sheets = new List<clSheet>();
        private List<clPNLT> m_Pnlt = new List<clPNLT>();

        private List<clGruppoCaldaie> m_GruppiCaldaie = new List<clGruppoCaldaie>();
        private string m_NomeCorrenteGruppiCaldaie = "";

        private clPRJD m_Prjd = new clPRJD();

        private SeldeVia.Application m_pcadApp;        // Istanza dell'applicaizone CAD
        private SeldeVia.Document m_doc;
        private clPdf m_objPdf;
        private bool m_errorResult;                       // Definisce se ci sono stati errori
        private BlockInsert m_lastBlkDataSheet;           // Inserimento dell'ultimo foglio effettuato

        // Apertura file INI
        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        static extern int GetPrivateProfileString(string Section,
            string Key, string Default, StringBuilder RetVal,
            int Size, string FilePath);

        private void compileSheetInfos(BlockInsert blk)
        {
            clUtility objUtil = new clUtility();

            if (m_Prjd.NOME_FILE != "")
            {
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
            if (m_Prjd.IMPIANTO_MONTE != "")
            {
                objUtil.setAttributeInBlock(blk, "Q_IMP_MONTE1", m_Prjd.IMPIANTO_MONTE);
            }
            if (m_Prjd.IMPIANTO_MONTE2 != "")
            {
                objUtil.setAttributeInBlock(blk, "Q_IMP_MONTE2", m_Prjd.IMPIANTO_MONTE2);
            }
        }

        // Imposta il foglio successivo dove iniziare a ridisegnare
        private bool setToNextSheet(bool isIntroSheet)
        {
            m_sheetNumber++;
            // Sheet 2 follows the intro sheet on the same row when isIntroSheet is true; otherwise
            // it opens a new row. Every later sheet moves one sheet width (450) to the right.
            if (m_sheetNumber == 2 & isIntroSheet)
            {
                m_currentX += m_sheetsDistanceX;
            }
            else if (m_sheetNumber == 2)
            {
                m_currentX = m_baseX;
                m_currentY = m_currentY - m_sheetsDistanceY;
            }
            else if(m_sheetNumber > 50 & (m_sheetNumber - 1) % 50 == 1)
            {
                m_currentX = m_baseX;
                m_currentY = m_currentY - m_sheetsDistanceY;

            }else
            {
                m_currentX += m_sheetsDistanceX;
            }
            return true;
        }

        // Imposta il foglio alla riga successiva dove iniziare a ridisegnare
        private bool setToNextRowSheet()
        {
            m_currentX = m_baseX - m_sheetsDistanceX;
            m_currentY -= m_sheetsDistanceY;
            return true;
        }

        // Elimina file dati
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
        /// Horizontal shift for a block, read from the [MOVEX] section of UTABLKS.INI next to the
        /// assembly. The key is the block name. A missing key gives the default "0", so the result
        /// is 0.0.
        /// </summary>
        private double readUTABLKSVAlue(string blkname)
        {
            string m_strInifilePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "UTABLKS.INI";
            StringBuilder objStrBuilder = new StringBuilder(255);
            GetPrivateProfileString("MOVEX", blkname, "0", objStrBuilder, 255, m_strInifilePath);
            // Commas are turned into dots and parsed with the invariant culture, so "12,5" and
            // "12.5" both read as 12.5 whatever the machine locale. A non-numeric value throws.
            return Convert.ToDouble(objStrBuilder.ToString().Replace(",", "."), CultureInfo.InvariantCulture);
        }

        // Carica file dati
        private bool loadDataFile()
        {
            string dataLine;
            string keyName;
            string keyValue;
            int posDiv;
            bool validData = false;

            m_dataLines.Clear();
            // A fresh clPRJD is created on each load, so no value from an earlier run survives.
            // NOME_FILE is the output drawing's file name, never a value from the data file.
            m_Prjd = new clPRJD();
            m_Prjd.NOME_FILE = Path.GetFileName(m_outDrawing);

            StreamReader dFile = new StreamReader(m_inDataFile, Encoding.UTF8);
            while (dFile.Peek() >= 0)
            {
                dataLine = dFile.ReadLine();
                // ".PRJD" and ".PLNT" may be the whole line (length 5 passes the > 4 test).
                if (dataLine.Length > 4 && dataLine.Substring(0, 5) == ".PRJD")
                {
                    validData = true;
                }
                if (dataLine.Length > 4 && dataLine.Substring(0, 5) == ".PLNT")
                {
                    validData = false;
                }
                // The ".PRJD" line itself is inside the block but has no '=', so it sets nothing.
                if (validData)
                {
                    // Only the first '=' splits key from value, so values may contain '='. Keys
                    // are matched exactly and case-sensitively. A repeated key overwrites the
                    // earlier value, and unknown keys are ignored.
                    posDiv = dataLine.IndexOf('=');
                    if (posDiv > -1)
                    {
                        keyName = dataLine.Substring(0, posDiv);
                        keyValue = dataLine.Substring(posDiv + 1);

                        switch (keyName)
                        {
                            case "NOME_PROGETTO":
                                m_Prjd.NOME_PROGETTO = keyValue;
                                break;
                            case "RIF_PROGETTO":
                                m_Prjd.RIF_PROGETTO = keyValue;
                                break;
                            case "CLIENTE":
                                m_Prjd.CLIENTE = keyValue;
                                break;
                            case "CLIENTE2":
                                m_Prjd.CLIENTE2 = keyValue;
                                break;
                            case "DATA_CREAZIONE":
                                m_Prjd.DATA_CREAZIONE = keyValue;
                                break;
                            case "TENSIONE":
                                m_Prjd.TENSIONE = keyValue;
                                break;
                            case "TERRA":
                                m_Prjd.TERRA = keyValue;
                                break;
                            case "FREQUENZA":
                                m_Prjd.FREQUENZA = keyValue;
                                break;
                            case "COMMITTENTE":
                                m_Prjd.COMMITTENTE = keyValue;
                                break;
                            case "COMMITTENTE2":
                                m_Prjd.COMMITTENTE2 = keyValue;
                                break;
                            case "COMMITTENTE3":
                                m_Prjd.COMMITTENTE3 = keyValue;
                                break;
                            case "COMMESSA":
                                m_Prjd.COMMESSA = keyValue;
                                break;
                            case "COMMESSA2":
                                m_Prjd.COMMESSA2 = keyValue;
                                break;
                            case "COMMESSA3":
                                m_Prjd.COMMESSA3 = keyValue;
                                break;
                            case "NOME_PROGETTO2":
                                m_Prjd.NOME_PROGETTO2 = keyValue;
                                break;
                            case "IMPIANTO_MONTE":
                                m_Prjd.IMPIANTO_MONTE = keyValue;
                                break;
                            case "IMPIANTO_MONTE2":
                                m_Prjd.IMPIANTO_MONTE2 = keyValue;
                                break;
                            case "IN_SBARRE":
                                m_Prjd.IN_SBARRE = keyValue;
                                break;
                            case "ICC_SBARRE":
                                m_Prjd.ICC_SBARRE = keyValue;
                                break;
                            case "CARPENTERIA":
                                m_Prjd.CARPENTERIA = keyValue;
                                break;
                            case "CLASSE_ISOLAMENTO":
                                m_Prjd.CLASSE_ISOLAMENTO = keyValue;
                                break;
                            case "IP":
                                m_Prjd.IP = keyValue;
                                break;
                            case "PROGETTO":
                                m_Prjd.PROGETTO = keyValue;
                                break;
                            case "ARCHIVIO":
                                m_Prjd.ARCHIVIO = keyValue;
                                break;
                            case "DISEGNATORE":
                                m_Prjd.DISEGNATORE = keyValue;
                                break;
                            case "REVISIONE":
                                m_Prjd.REVISIONE = keyValue;
                                break;
                            case "TAVOLA":
                                m_Prjd.TAVOLA = keyValue;
                                break;
                            // The file key INTESTAZIONE1 fills the field INTESTAZIONE (no suffix).
                            // The attribute written later is again INTESTAZIONE1.
                            case "INTESTAZIONE1":
                                m_Prjd.INTESTAZIONE = keyValue;
                                break;
                            case "INTESTAZIONE2":
                                m_Prjd.INTESTAZIONE2 = keyValue;
                                break;
                            case "INTESTAZIONE3":
                                m_Prjd.INTESTAZIONE3 = keyValue;
                                break;
                            case "INTESTAZIONE4":
                                m_Prjd.INTESTAZIONE4 = keyValue;
                                break;
                            case "SCHEMI_TIPICI":
                                m_Prjd.SCHEMI_TIPICI = keyValue;
                                break;
                            default:
                                break;
                        }
                    }
                }
                // Every line is stored, including those outside .PRJD, because readTot_X and
                // readCaldaie scan this list rather than the file.
                m_dataLines.Add(dataLine);
            }
            dFile.Close();
            // Totals are read from the whole file, not only from the .PRJD block, so they must run
            // after the list is complete.
            readTot_X();
            return true;
        }

        // Legge il totale dei punti per ogni tipo
        private void readTot_X()
        {
            string keyName = "";
            string keyValue = "";
            int posDiv;

            foreach (string dataLine in m_dataLines)
            {
                posDiv = dataLine.IndexOf('=');
                if (posDiv > -1)
                {
                    keyName = dataLine.Substring(0, posDiv);
                    keyValue = dataLine.Substring(posDiv + 1);
                    if (keyName == "TOT_AI")
                    {
                        m_Prjd.TOT_AI = keyValue;
                    }
                    else if (keyName == "TOT_DI")
                    {
                        m_Prjd.TOT_DI = keyValue;
                    }
                    else if (keyName == "TOT_AO")
                    {
                        m_Prjd.TOT_AO = keyValue;
                    }
                    else if (keyName == "TOT_DO")
                    {
                        m_Prjd.TOT_DO = keyValue;
                    }
                    else if (keyName == "TOT_PL")
                    {
                        m_Prjd.TOT_PL = keyValue;
                    }
                }
            }
        }

        /// <summary>
        /// Exact, case-sensitive, whole-line match. Surrounding spaces make a line not match.
        /// </summary>
        private bool existInData(string str)
        {
            bool setFlag = false;
            foreach (string dataLine in m_dataLines)
            {
                if (dataLine == str)
                {
                    setFlag = true;
                    break;
                }
            }
            return setFlag;
        }

        private bool readCaldaie(string startStr, string endStr)
        {
            bool loadFlag = false;
            bool isCaldaia = false;
            bool isItemGroup = false;
            int itemNum = 0;
            int posDiv;
            string keyName;
            string keyValue;
            string groupNameTmp = "";
            string itemNameTmp = "";
            clCaldaia actualItem = null;
            string arbitraryValue = "";

            m_GruppiCaldaie.Clear();
            // Remembered so that ceateSchSheetsCaldaie can look up the -MANCANTI section in
            // CTBLKS.INI for this section.
            m_NomeCorrenteGruppiCaldaie = startStr;

            if (existInData(endStr))
            {
                // These sections have no group or device header lines of their own. So one group
                // and one item, both named after startStr, are created up front to receive the
                // keys.
                if ((startStr == ".CONTROLLER" && endStr == ".END CONTROLLER") ||
                    (startStr == ".ACS" && endStr == ".END ACS") ||
                    (startStr == ".CENTRALE_IDRICA" && endStr == ".END CENTRALE_IDRICA") ||
                    (startStr == ".STACCO_DI_PIANO" && endStr == ".END STACCO_DI_PIANO"))
                {
                    groupNameTmp = startStr;
                    itemNameTmp = startStr;
                    m_GruppiCaldaie.Add(new clGruppoCaldaie(groupNameTmp));
                    clGruppoCaldaie actualGroup = m_GruppiCaldaie.Last();
                    actualGroup.Items.Add(new clCaldaia(itemNameTmp));
                    actualItem = actualGroup.Items.Last();

                }
                // The loop stops at the first endStr line anywhere in the file. Lines before
                // startStr are read but ignored because loadFlag is still false.
                foreach (string dataLine in m_dataLines)
                {
                    if (dataLine == endStr)
                    {
                        break;
                    }

                    // loadFlag is raised at the bottom of the loop, so the startStr line itself is
                    // never parsed as data. Parsing begins with the line after it.
                    if (loadFlag)
                    {

                        // For .ACS, the pre-created item is renamed to the ".ACS LAYOUT=n" line.
                        // getCustomAlternativeBlock then finds the per-layout section. This
                        // happens on the first line after that header.
                        if (startStr == ".ACS" && actualItem.NOME == startStr)
                        {
                            actualItem.NOME = arbitraryValue;
                        }

                        isItemGroup = false;
                        isCaldaia = false;
                        // A group header (".GRUPPO NUM=" or ".COLLETTORE NUM=") opens a new group.
                        // The device lines below open a new item in the last group opened, so a
                        // device line needs a group before it.
                        if ((dataLine.Length > 12 && dataLine.Substring(0, 12) == ".GRUPPO NUM=") ||
                            (dataLine.Length > 16 && dataLine.Substring(0, 16) == ".COLLETTORE NUM="))
                        {
                            groupNameTmp = dataLine;
                            isItemGroup = true;
                        }
                        else if ((dataLine.Length > 9 && dataLine.Substring(0, 9) == ".CALDAIA_") ||
                            (dataLine.Length > 13 && dataLine.Substring(0, 13) == ".GRUPO_FRIGO_") ||
                            (dataLine.Length > 17 && dataLine.Substring(0, 17) == ".POMPA_DI_CALORE_") ||
                            (dataLine.Length > 13 && dataLine.Substring(0, 13) == ".POLIVALENTE_") ||
                            (dataLine.Length > 16 && dataLine.Substring(0, 16) == ".LINEA_SUPERIORE") ||
                            (dataLine.Length > 16 && dataLine.Substring(0, 16) == ".LINEA_INFERIORE") ||
                            (dataLine.Length > 13 && dataLine.Substring(0, 13) == ".SPILLAMENTO_"))
                        {
                            itemNameTmp = dataLine;
                            isCaldaia = true;
                        }
                        // Exchanger items all go under one ".TELERISCALDAMENTO" group, created
                        // only if no group exists yet. Otherwise they are appended to the last
                        // group, whatever its name.
                        if (dataLine.Length > 13 && dataLine.Substring(0, 13) == ".SCAMBIATORE_")
                        {
                            itemNameTmp = dataLine;
                            groupNameTmp = ".TELERISCALDAMENTO"; // Il nodo degli scambiatori è collegato al gruppo che serve
                            if (m_GruppiCaldaie.Count == 0)
                            {
                                m_GruppiCaldaie.Add(new clGruppoCaldaie(groupNameTmp));
                            }

                            clGruppoCaldaie actualGroup = m_GruppiCaldaie.Last();
                            actualGroup.Items.Add(new clCaldaia(itemNameTmp));
                            actualItem = actualGroup.Items.Last();
                        }
                        else if (dataLine.Length > 12 && dataLine.Substring(0, 13) == ".LEFT_DEVICES") // Unità interne a sinistra
                        {
                            m_GruppiCaldaie.Add(new clGruppoCaldaie(dataLine));
                            clGruppoCaldaie actualGroup = m_GruppiCaldaie.Last();
                            actualGroup.Items.Add(new clCaldaia(dataLine));
                            actualItem = actualGroup.Items.Last();
                            itemNameTmp = dataLine;
                            groupNameTmp = dataLine;
                        }
                        else if (isItemGroup)
                        {
                            m_GruppiCaldaie.Add(new clGruppoCaldaie(groupNameTmp));
                        }
                        else if (isCaldaia)
                        {
                            clGruppoCaldaie actualGroup = m_GruppiCaldaie.Last();
                            actualGroup.Items.Add(new clCaldaia(itemNameTmp));
                            actualItem = actualGroup.Items.Last();
                        }
                        else if (itemNameTmp != "" && groupNameTmp != "")
                        {
                            posDiv = dataLine.IndexOf('=');
                            if (posDiv > -1)
                            {
                                itemNum = -1;
                                // Key shapes handled. SIGLA_03_01 and COD_03_02 go to slot 3 as
                                // SIGLA01 / COD02. POSIZIONE_05 goes to slot 5 as POSIZIONE, and
                                // POSIZIONE_05_xxx to slot 5 as POSIZIONE_VALORI. DESC_ESTESA_07
                                // goes to slot 7. MOLTIPLICATORE_04 and DESCRIZIONE_04 go to slot
                                // 4. The slot suffix must be numeric.
                                string[] keyNameArr = dataLine.Substring(0, posDiv).Split('_');
                                keyValue = dataLine.Substring(posDiv + 1);
                                if (keyNameArr.Count() > 1)
                                {
                                    keyName = "";
                                    // For SIGLA/COD, the third part is joined without '_':
                                    // "SIGLA_03_01" becomes keyName "SIGLA01" with itemNum 3.
                                    if (keyNameArr[0] == "SIGLA" || keyNameArr[0] == "COD")
                                    {
                                        itemNum = Convert.ToInt16(keyNameArr[1]);
                                        keyName = keyNameArr[0] + keyNameArr[2];
                                    }
                                    else if (keyNameArr[0] == "POSIZIONE" && keyNameArr.Count() == 2)
                                    {
                                        itemNum = Convert.ToInt16(keyNameArr[1]);
                                        keyName = keyNameArr[0];
                                    }
                                    else if (keyNameArr[0] == "POSIZIONE" && keyNameArr.Count() == 3)
                                    {
                                        itemNum = Convert.ToInt16(keyNameArr[1]);
                                        keyName = "POSIZIONE_VALORI";
                                    }
                                    else if (keyNameArr[0] == "DESC" && keyNameArr[1] == "ESTESA")
                                    {
                                        itemNum = Convert.ToInt16(keyNameArr[2]);
                                        keyName = "DESC_ESTESA";
                                    }
                                    else if (keyNameArr[0] == "NUM" && keyNameArr[1] == "FANCOIL")
                                    {
                                        keyName = keyNameArr[0] + "_" + keyNameArr[1];
                                    }else if(keyNameArr[0] == "MOLTIPLICATORE" || (keyNameArr[0] == "DESCRIZIONE" && keyNameArr.Count() == 2 && keyNameArr[1] != "LINEA"))
                                    {
                                        itemNum = Convert.ToInt16(keyNameArr[1]);
                                        keyName = keyNameArr[0];
                                    }

                                    // An empty keyName (an unrecognised shape) matches no case, so
                                    // the line is dropped.
                                    switch (keyName)
                                    {
                                        case "SIGLA01":
                                            actualItem.Items[itemNum].SIGLA01 = keyValue;
                                            break;
                                        case "SIGLA02":
                                            actualItem.Items[itemNum].SIGLA02 = keyValue;
                                            break;
                                        case "SIGLA03":
                                            actualItem.Items[itemNum].SIGLA03 = keyValue;
                                            break;
                                        case "COD01":
                                            actualItem.Items[itemNum].COD01 = keyValue;
                                            break;
                                        case "COD02":
                                            actualItem.Items[itemNum].COD02 = keyValue;
                                            break;
                                        case "COD03":
                                            actualItem.Items[itemNum].COD03 = keyValue;
                                            break;
                                        case "DESC_ESTESA":
                                            actualItem.Items[itemNum].DESC_ESTESA = keyValue;
                                            break;
                                        // POSIZIONE is "MAIN" or "MAIN;CONN". MAIN is the block
                                        // drawn for the slot and CONN is a connection block placed
                                        // at the MAIN block's PUNTO0 attribute. An empty value
                                        // marks the slot as unused (MAIN_BLK ""), which
                                        // countValidItems and the drawing loop rely on.
                                        case "POSIZIONE":
                                            string[] Blk_and_conn = keyValue.Split(';');
                                            actualItem.Items[itemNum].POSIZIONE = keyValue;
                                            if (Blk_and_conn.Count() == 2)
                                            {
                                                actualItem.Items[itemNum].MAIN_BLK = Blk_and_conn[0];
                                                actualItem.Items[itemNum].CONN_BLK = Blk_and_conn[1];
                                                actualItem.Items[itemNum].MOVE_X = readUTABLKSVAlue(Blk_and_conn[0]);
                                            }
                                            else if(keyValue != "")
                                            {
                                                actualItem.Items[itemNum].MAIN_BLK = keyValue;
                                                actualItem.Items[itemNum].CONN_BLK = "";
                                                actualItem.Items[itemNum].MOVE_X = readUTABLKSVAlue(keyValue);
                                            }
                                            else
                                            {
                                                actualItem.Items[itemNum].MAIN_BLK = "";
                                                actualItem.Items[itemNum].CONN_BLK = "";
                                                actualItem.Items[itemNum].MOVE_X = 0.0;
                                            }
                                            break;
                                        case "POSIZIONE_VALORI":
                                            actualItem.Items[itemNum].CONN_BLK_VALUES = keyValue;
                                            break;
                                        case "MOLTIPLICATORE":
                                            actualItem.Items[itemNum].MOLTIPLICATORE = keyValue;
                                            break;
                                        case "DESCRIZIONE":
                                            actualItem.Items[itemNum].DESCRIZIONE = keyValue;
                                            break;
                                        default:
                                            break;
                                    }
                                }
                            }
                        }
                    }

                    // Besides the exact start line, for .ACS any ".ACS LAYOUT=" line also switches
                    // loading on and is kept for the rename above.
                    if (dataLine == startStr)
                    {
                        loadFlag = true;
                    }
                    else if (startStr == ".ACS" && dataLine.Length > 11 && dataLine.Substring(0,12) == ".ACS LAYOUT=")
                    {
                        arbitraryValue = dataLine;
                        loadFlag = true;
                    }
                }

            }
            return m_GruppiCaldaie.Count > 0;
        }

        // Crea il disegno
        private bool ceateNewDrawing()
        {
            clUtility objUtil = new clUtility();

            try
            {
                File.Copy(m_templateDrawing, m_outDrawing, true);
                m_doc = m_pcadApp.Documents.Open(m_outDrawing);
                objUtil.saveDocumentType(m_pcadApp, SheetManagerType.Knx);
                
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("CreateNewDrawing : " + ex.Message);
                m_errorResult = true;
                return false;
            }
            return true;
        }

        // Salva disegno
        private bool saveDrawing(int dwgVersion)
        {
            try
            {
                m_doc.SaveAs(m_outDrawing, (FileVersions) dwgVersion);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                m_errorResult = true;
            }
            return true;
        }

        // Inserisce le tavole iniziali
        private bool ceateIntroSheets()
        {
            string introSheet;
            string dataSheet;
            string legendSheet;
            Point pt;
            BlockInsert objBlk;
            clUtility objUtil = new clUtility();

            introSheet = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_INTESTAZIONE.dwg");
            legendSheet = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_LEGENDA.dwg");
            dataSheet = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_PROG_HVAC.dwg");
            string tableSheet = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_TAV_hvac.dwg");

            pt = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
            objBlk = m_doc.ModelSpace.InsertBlock(pt, introSheet, 1.0, 1.0, 1.0, 0.0);
            InsertLogo(pt);

            pt = m_pcadApp.Library.CreatePoint(m_currentX + -16.0, m_currentY + -305.0);
            objBlk = m_doc.ModelSpace.InsertBlock(pt, dataSheet, 1.0, 1.0, 1.0, 0.0);
            compileSheetInfos(objBlk);
            // The table block goes at the same point as the project data block. Only the table
            // block is kept as m_lastBlkDataSheet, so the last sheet's "next sheet" field can be
            // cleared at the end.
            objBlk = m_doc.ModelSpace.InsertBlock(pt, tableSheet, 1.0, 1.0, 1.0, 0.0);
            if (m_Prjd.NOME_PROGETTO != "")
            {
                objUtil.setAttributeInBlock(objBlk, "IMPIANTO", m_Prjd.NOME_PROGETTO);
            }
            m_lastBlkDataSheet = objBlk;
            // Sheet 1 shows NUMFOG 1 and NUMFOGSEG 2. Every sheet points to the following one
            // until resetLastNumFogSeg clears the last.
            objUtil.setAttributeInBlock(objBlk, "NUMFOG", m_sheetNumber.ToString());
            objUtil.setAttributeInBlock(objBlk, "NUMFOGSEG", (m_sheetNumber +1).ToString());
            objUtil.setAttributeInBlock(objBlk, "FILE", m_Prjd.NOME_FILE);
            objUtil.setAttributeInBlock(objBlk, "PROGETTO", m_Prjd.PROGETTO);
            objUtil.setAttributeInBlock(objBlk, "ARCHIVIO", m_Prjd.ARCHIVIO);
            objUtil.setAttributeInBlock(objBlk, "DISEGNATORE", m_Prjd.DISEGNATORE);
            objUtil.setAttributeInBlock(objBlk, "CLIENTE1", m_Prjd.CLIENTE);
            objUtil.setAttributeInBlock(objBlk, "CLIENTE2", m_Prjd.CLIENTE2);
            objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
            objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
            objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
            objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
            objUtil.setAttributeInBlock(objBlk, "DATA", m_Prjd.DATA_CREAZIONE);
            return true;
        }

        private int createTableSheetCaldaie(string basePath, clUtility objUtil)
        {
            int nRiga = 0;
            double cXs = 0;
            double cYs = 0;
            Point pt;
            BlockInsert objBlk;
            int counter = 1;
            string blkName = "";

            string introSheet = basePath + "FG_INTESTAZIONE.dwg";
            string dataSheet = basePath + "ATT_TAV_hvac.dwg";

            counter = 1;
            foreach (clGruppoCaldaie objGrCa in m_GruppiCaldaie)
            {
                foreach (clCaldaia objCa in objGrCa.Items)
                {
                    foreach (clPNLT objDP in objCa.Items)
                    {
                        if (objDP.SIGLA01 != "" || objDP.SIGLA02 != "" || objDP.SIGLA03 != "" ||
                        objDP.COD01 != "" || objDP.COD02 != "" || objDP.COD03 != "" || objDP.DESC_ESTESA != "")
                        {
                            // A new sheet is opened for rows 1, 23, 45 and so on ((counter - 1) %
                            // 22 == 0). A section with no filled slots adds no table sheet.
                            if (counter == 1 || (counter - 1) % 22 == 0)
                            {
                                setToNextSheet(false);
                                // Foglio intestazione
                                pt = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                                objBlk = m_doc.ModelSpace.InsertBlock(pt, introSheet, 1.0, 1.0, 1.0, 0.0);
                                InsertLogo(pt);

                                pt = m_pcadApp.Library.CreatePoint(m_currentX + -16.0, m_currentY + -305.0);
                                objBlk = m_doc.ModelSpace.InsertBlock(pt, dataSheet, 1.0, 1.0, 1.0, 0.0);
                                m_lastBlkDataSheet = objBlk;
                                objUtil.setAttributeInBlock(objBlk, "IMPIANTO", m_Prjd.NOME_PROGETTO);
                                objUtil.setAttributeInBlock(objBlk, "NUMFOG", m_sheetNumber.ToString());
                                objUtil.setAttributeInBlock(objBlk, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                                objUtil.setAttributeInBlock(objBlk, "FILE", m_Prjd.NOME_FILE);
                                objUtil.setAttributeInBlock(objBlk, "PROGETTO", m_Prjd.PROGETTO);
                                objUtil.setAttributeInBlock(objBlk, "ARCHIVIO", m_Prjd.ARCHIVIO);
                                objUtil.setAttributeInBlock(objBlk, "DISEGNATORE", m_Prjd.DISEGNATORE);
                                objUtil.setAttributeInBlock(objBlk, "CLIENTE1", m_Prjd.CLIENTE);
                                objUtil.setAttributeInBlock(objBlk, "CLIENTE2", m_Prjd.CLIENTE2);
                                objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                                objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                                objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                                objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
                                objUtil.setAttributeInBlock(objBlk, "DATA", m_Prjd.DATA_CREAZIONE);

                                blkName = basePath + "TAB_DESC.dwg";
                                pt = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                                objBlk = m_doc.ModelSpace.InsertBlock(pt, blkName, 1.0, 1.0, 1.0, 0.0);

                                // Rows start at the frame origin of the sheet just opened. The row
                                // counter runs across all groups and items of the section.
                                cXs = m_currentX;
                                cYs = m_currentY;
                            }
                            blkName = basePath + "TAB_DESC_L.dwg";
                            pt = m_pcadApp.Library.CreatePoint(cXs, cYs);
                            objBlk = m_doc.ModelSpace.InsertBlock(pt, blkName, 1.0, 1.0, 1.0, 0.0);

                            objUtil.setAttributeInBlock(objBlk, "COD_01", objDP.COD01);
                            objUtil.setAttributeInBlock(objBlk, "COD_02", objDP.COD02);
                            objUtil.setAttributeInBlock(objBlk, "COD_03", objDP.COD03);
                            objUtil.setAttributeInBlock(objBlk, "SIGLA_01", objDP.SIGLA01);
                            objUtil.setAttributeInBlock(objBlk, "SIGLA_02", objDP.SIGLA02);
                            objUtil.setAttributeInBlock(objBlk, "SIGLA_03", objDP.SIGLA03);
                            objUtil.setAttributeInBlock(objBlk, "DESC_ESTESA", objDP.DESC_ESTESA);

                            cYs = cYs + -9.9;
                            counter++;
                        }
                    }
                }
            }



            return nRiga;
        }

        private int countValidItems(List<clPNLT> lst)
        {
            int counter = 0;
            foreach (clPNLT objDP in lst)
            {
                if (objDP.MAIN_BLK != "")
                {
                    counter++;
                }
            }
            return counter;
        }

        private string getCustomAdditionalBlock(string blkName, int itemGroupIndex, int groupCount, int itemColumn)
        {
            string m_strInifilePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "CTBLKS.INI";
            StringBuilder objStrBuilder = new StringBuilder(255);
            string keySection = "COLONNA" + itemColumn.ToString();

            string sectionName = "";


            // A group of a single item always uses -UNICOGRUPPO, even though it is both first and
            // last.
            if (groupCount == 1)
            {
                sectionName = keySection + "-UNICOGRUPPO";
            }else if (itemGroupIndex == 0)
            {
                sectionName = keySection + "-INIZIOGRUPPO";
            }
            else if(itemGroupIndex == groupCount-1)
            {
                sectionName = keySection + "-FINEGRUPPO";
            }
            else
            {
                sectionName = keySection + "-INGRUPPO";
            }

            GetPrivateProfileString(sectionName, blkName, "", objStrBuilder, 255, m_strInifilePath);
            return objStrBuilder.ToString();
        }

        private string getCustomAlternativeBlock(string groupName, string itemName, int indexPosition)
        {
            bool validItem = true;
            string retStr = "";
            string sectionName = "";



            string m_strInifilePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + "CTBLKS.INI";
            StringBuilder objStrBuilder = new StringBuilder(255);
            sectionName = groupName;

            if (itemName == ".LEFT_DEVICES")
            {
                validItem = false;
            }

            if (validItem)
            {
                // These item names use their own section. Any other item uses the section of the
                // whole data section (for example ".CALDAIE").
                if (itemName == ".LINEA_SUPERIORE TIPO=ACCUMULO" ||
                    itemName == ".LINEA_INFERIORE TIPO=ACCUMULO" ||
                    itemName == ".LINEA_SUPERIORE TIPO=SCAMBIATORE" ||
                    itemName == ".LINEA_SUPERIORE TIPO=SOLO_CONNESSIONE" ||
                    itemName == ".LINEA_INFERIORE TIPO=SOLO_CONNESSIONE" ||
                    itemName == ".ACS LAYOUT=1" ||
                    itemName == ".ACS LAYOUT=2" ||
                    itemName == ".ACS LAYOUT=3")
                {
                    sectionName = itemName;
                }

                // The leading dot is removed, and spaces and '=' become '_'. Example:
                // ".LINEA_SUPERIORE TIPO=ACCUMULO" becomes
                // "LINEA_SUPERIORE_TIPO_ACCUMULO-MANCANTI".
                if (sectionName.Substring(0, 1) == ".")
                {
                    sectionName = sectionName.Substring(1);
                }

                sectionName = sectionName.Replace(" ", "_");
                sectionName = sectionName.Replace("=", "_");

                // The slot index is written with two digits: slot 5 becomes key "POSIZIONE_05".
                GetPrivateProfileString(sectionName + "-MANCANTI", "POSIZIONE_" + indexPosition.ToString("D2"), "", objStrBuilder, 255, m_strInifilePath);
                retStr = objStrBuilder.ToString();

            }

            return retStr;
        }

        // Inserisce i fogli degli schemi caldaie
        private bool ceateSchSheetsCaldaie()
        {
            string basePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");

            string introSheet = basePath + "FG_INTESTAZIONE.dwg";
            string dataSheet = basePath + "ATT_TAV_hvac.dwg";
            string blkPath = "";

            BlockInsert objBlk;
            Point pt;
            double  cXs = 0;
            double cYs = 0;
            double vAddedX = 0;
            clUtility objUtil = new clUtility();
            string conn_primary = "";           // Attacco primario di riferimento
            string conn_lastDeviceAdded = "";   // Ultima posizione utilizzata (quella che precede l'attacco secondario)
            int itemsCount = 0;
            // vC is the column (1 or 2) of the next item. vCounterItem counts items across the
            // section, and an odd value opens a new sheet.
            int vC = 1;

            NumberFormatInfo formatInfo = new NumberFormatInfo();
            formatInfo.NumberDecimalSeparator = ".";

            // The code table sheets come first, so the schematic sheets follow them in numbering
            // and position.
            createTableSheetCaldaie(basePath, objUtil);


            int vCounterItem = 1;
            int itemColumn;
            int itemGroupIndex;
            int indxPosition;

            foreach (clGruppoCaldaie objGrCa in m_GruppiCaldaie)
            {
                itemGroupIndex = -1;
                foreach (clCaldaia objCa in objGrCa.Items)
                {
                    // A lower line directly after an upper line is drawn in the same column as it.
                    // Both counters step back so the later increments leave them unchanged. No new
                    // sheet is opened, and the two are drawn one over the other.
                    if (objCa.NOME.IndexOf(".LINEA_INFERIORE") > -1 && conn_lastDeviceAdded.IndexOf(".LINEA_SUPERIORE") > -1)
                    {
                        vCounterItem--;
                        vC--;
                    }
                    else if (vCounterItem % 2 != 0)
                    {
                        setToNextSheet(false);
                        // Foglio intestazione
                        pt = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        objBlk = m_doc.ModelSpace.InsertBlock(pt, introSheet, 1.0, 1.0, 1.0, 0.0);
                        InsertLogo(pt);

                        pt = m_pcadApp.Library.CreatePoint(m_currentX + -16.0, m_currentY + -305.0);
                        objBlk = m_doc.ModelSpace.InsertBlock(pt, dataSheet, 1.0, 1.0, 1.0, 0.0);
                        m_lastBlkDataSheet = objBlk;
                        objUtil.setAttributeInBlock(objBlk, "IMPIANTO", m_Prjd.NOME_PROGETTO);
                        objUtil.setAttributeInBlock(objBlk, "NUMFOG", m_sheetNumber.ToString());
                        objUtil.setAttributeInBlock(objBlk, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                        objUtil.setAttributeInBlock(objBlk, "FILE", m_Prjd.NOME_FILE);
                        objUtil.setAttributeInBlock(objBlk, "PROGETTO", m_Prjd.PROGETTO);
                        objUtil.setAttributeInBlock(objBlk, "ARCHIVIO", m_Prjd.ARCHIVIO);
                        objUtil.setAttributeInBlock(objBlk, "DISEGNATORE", m_Prjd.DISEGNATORE);
                        objUtil.setAttributeInBlock(objBlk, "CLIENTE1", m_Prjd.CLIENTE);
                        objUtil.setAttributeInBlock(objBlk, "CLIENTE2", m_Prjd.CLIENTE2);
                        objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                        objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                        objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                        objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
                        objUtil.setAttributeInBlock(objBlk, "DATA", m_Prjd.DATA_CREAZIONE);

                        // Only the first schematic sheet of a section uses PID_BASE_CT. Later
                        // sheets of the same section use PID_BASE2_CT. Both get the point totals
                        // from the whole file.
                        if(vCounterItem == 1)
                        {
                            blkPath = basePath + "PID_BASE_CT.dwg";
                        }
                        else
                        {
                            blkPath = basePath + "PID_BASE2_CT.dwg";
                        }
                        pt = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        objBlk = m_doc.ModelSpace.InsertBlock(pt, blkPath, 1.0, 1.0, 1.0, 0.0);
                        objUtil.setAttributeInBlock(objBlk, "TOT_AI", m_Prjd.TOT_AI);
                        objUtil.setAttributeInBlock(objBlk, "TOT_DI", m_Prjd.TOT_DI);
                        objUtil.setAttributeInBlock(objBlk, "TOT_AO", m_Prjd.TOT_AO);
                        objUtil.setAttributeInBlock(objBlk, "TOT_DO", m_Prjd.TOT_DO);
                        objUtil.setAttributeInBlock(objBlk, "TOT_PL", m_Prjd.TOT_PL);
                        vC = 1;
                    }

                    indxPosition = -1;
                    

                    // itemsCount and itemGroupIndex give the item's place within its own group,
                    // which is what getCustomAdditionalBlock needs. itemGroupIndex resets to -1 at
                    // each group.
                    itemsCount = objGrCa.Items.Count;


                    itemGroupIndex++;
                    foreach (clPNLT objDP in objCa.Items)
                    {

                        // indxPosition is the slot number 0..99. It matches the POSIZIONE_nn key
                        // that filled the slot.
                        indxPosition++;

                        if (vC == 2)
                        {
                            vAddedX = 205;
                        }
                        else
                        {
                            vAddedX = 0;
                        }
                        // A slot with a main block draws it (plus any extra block). An empty slot
                        // draws the -MANCANTI alternative, if one is configured. Missing .dwg
                        // files are reported and skipped.
                        if (objDP.MAIN_BLK != "")
                        {
                            objBlk = null;
                            blkPath = basePath + objDP.MAIN_BLK + ".dwg";
                            if(File.Exists(blkPath))
                            {
                                pt = m_pcadApp.Library.CreatePoint(m_currentX + vAddedX, m_currentY);
                                objBlk = m_doc.ModelSpace.InsertBlock(pt, blkPath, 1.0, 1.0, 1.0, 0.0);
                                if(objDP.MOLTIPLICATORE != "")
                                {
                                    objUtil.setAttributeInBlock(objBlk, "MOLTIPLICATORE", objDP.MOLTIPLICATORE);
                                }

                                if (objDP.DESCRIZIONE != "")
                                {
                                    objUtil.setAttributeInBlock(objBlk, "DESCRIZIONE", objDP.DESCRIZIONE);
                                }
                                if (objDP.SIGLA01 != "")
                                {
                                    objUtil.setAttributeInBlock(objBlk, "SIGLA_01", objDP.SIGLA01);
                                }

                                itemColumn = vC;
                                blkPath = getCustomAdditionalBlock(objDP.MAIN_BLK, itemGroupIndex, itemsCount, itemColumn);
                                    if (blkPath != "")
                                    {
                                        blkPath = basePath + blkPath + ".dwg";
                                    if (File.Exists(blkPath))
                                    {
                                        m_doc.ModelSpace.InsertBlock(pt, blkPath, 1.0, 1.0, 1.0, 0.0);
                                    }
                                    else
                                    {
                                        MessageBox.Show("(1001) " + objUtil.GetResourceString("ErrorInsertIn", new string[] { blkPath }));
                                    }
                                    }
                            }
                            else
                            {
                                MessageBox.Show("(1002) " + objUtil.GetResourceString("ErrorInsertIn", new string[] { blkPath }));
                            }
                            

                            if(objBlk != null)
                            {
                                if (objDP.CONN_BLK != "")
                                {
                                    // The connection block is placed at the main block's PUNTO0
                                    // attribute, in the form "x:y" with either decimal separator.
                                    // y is negated, so "12,5:40" places the block at (X + 12.5 +
                                    // column offset, Y - 40).
                                    cXs = 0;
                                    cYs = 0;
                                    string cVarPunto0 = objUtil.getAttributeValueInBlock(objBlk, "PUNTO0");
                                    int pointPos = cVarPunto0.IndexOf(":");
                                    // Without a ':' in PUNTO0, the connection block is not drawn.
                                    if (pointPos > -1)
                                    {
                                        cXs = Convert.ToDouble(cVarPunto0.Substring(0, pointPos).Replace(',', '.'), formatInfo);
                                        cYs = Convert.ToDouble(cVarPunto0.Substring(pointPos + 1).Replace(',', '.'), formatInfo) * -1.0;

                                        blkPath = basePath + objDP.CONN_BLK + ".dwg";
                                        if (File.Exists(blkPath))
                                        {
                                            pt = m_pcadApp.Library.CreatePoint(m_currentX + cXs + vAddedX, m_currentY + cYs);
                                            objBlk = m_doc.ModelSpace.InsertBlock(pt, blkPath, 1.0, 1.0, 1.0, 0.0);
                                            if (objDP.CONN_BLK_VALUES != "")
                                            {
                                                // The values line must hold exactly five
                                                // ';'-separated parts, in the order AO;DO;AI;DI;PL.
                                                // Any other count leaves the attributes unset.
                                                string[] conn_valueArr = objDP.CONN_BLK_VALUES.Split(';');
                                                if (conn_valueArr.Count() == 5)
                                                {
                                                    objUtil.setAttributeInBlock(objBlk, "AO", conn_valueArr[0]);
                                                    objUtil.setAttributeInBlock(objBlk, "DO", conn_valueArr[1]);
                                                    objUtil.setAttributeInBlock(objBlk, "AI", conn_valueArr[2]);
                                                    objUtil.setAttributeInBlock(objBlk, "DI", conn_valueArr[3]);
                                                    objUtil.setAttributeInBlock(objBlk, "PL", conn_valueArr[4]);
                                                }
                                            }
                                        }
                                        else
                                        {
                                            MessageBox.Show("(1003) " + objUtil.GetResourceString("ErrorInsertIn", new string[] { blkPath }));
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            blkPath = getCustomAlternativeBlock(m_NomeCorrenteGruppiCaldaie, objCa.NOME, indxPosition);
                            if(blkPath != "")
                            {
                                blkPath = basePath + blkPath + ".dwg";
                                if (File.Exists(blkPath))
                                {
                                    pt = m_pcadApp.Library.CreatePoint(m_currentX + vAddedX, m_currentY);
                                    objBlk = m_doc.ModelSpace.InsertBlock(pt, blkPath, 1.0, 1.0, 1.0, 0.0);
                                }
                                else
                                {
                                    MessageBox.Show("(1004) " + objUtil.GetResourceString("ErrorInsertIn", new string[] { blkPath }));
                                }
                            }
                        }
                    }
                    // Advances to the other column. After column 2, the next odd vCounterItem
                    // opens a new sheet and resets vC to 1.
                    vC++;
                    vCounterItem++;
                    // Kept so that the next item can tell whether it is a lower line following an
                    // upper line.
                    conn_lastDeviceAdded = objCa.NOME;
                }


            }
            return true;
        }

        /// <summary>
        /// Clears "next sheet" on the last sheet drawn. It must run after every sheet has been
        /// created.
        /// </summary>
        private void resetLastNumFogSeg(clUtility objUtil)
        {
            objUtil.setAttributeInBlock(m_lastBlkDataSheet, "NUMFOGSEG", "");
        }

        // Inserisce le tavole schemi tipici
        private bool ceateTipicSheets()
        {
            string basePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");

            string introSheet = basePath + "FG_INTESTAZIONE.dwg";
            string dataSheet = basePath + "ATT_TAV_hvac.dwg";
            string blkPath = "";
            

            BlockInsert objBlk;
            Point pt;
            clUtility objUtil = new clUtility();
            string[] FileList = m_Prjd.SCHEMI_TIPICI.Split(';');

            foreach(string fileListItem in FileList)
            {
                if(fileListItem != "")
                {
                    blkPath = fileListItem.Split(':')[0];

                    setToNextSheet(false);
                    // Foglio intestazione
                    pt = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                    objBlk = m_doc.ModelSpace.InsertBlock(pt, introSheet, 1.0, 1.0, 1.0, 0.0);
                    InsertLogo(pt);

                    pt = m_pcadApp.Library.CreatePoint(m_currentX + -16.0, m_currentY + -305.0);
                    objBlk = m_doc.ModelSpace.InsertBlock(pt, dataSheet, 1.0, 1.0, 1.0, 0.0);

                    m_lastBlkDataSheet = objBlk;
                    objUtil.setAttributeInBlock(objBlk, "IMPIANTO", m_Prjd.NOME_PROGETTO);
                    objUtil.setAttributeInBlock(objBlk, "NUMFOG", m_sheetNumber.ToString());
                    objUtil.setAttributeInBlock(objBlk, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
                    objUtil.setAttributeInBlock(objBlk, "FILE", m_Prjd.NOME_FILE);
                    objUtil.setAttributeInBlock(objBlk, "PROGETTO", m_Prjd.PROGETTO);
                    objUtil.setAttributeInBlock(objBlk, "ARCHIVIO", m_Prjd.ARCHIVIO);
                    objUtil.setAttributeInBlock(objBlk, "DISEGNATORE", m_Prjd.DISEGNATORE);
                    objUtil.setAttributeInBlock(objBlk, "CLIENTE1", m_Prjd.CLIENTE);
                    objUtil.setAttributeInBlock(objBlk, "CLIENTE2", m_Prjd.CLIENTE2);
                    objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
                    objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
                    objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
                    objUtil.setAttributeInBlock(objBlk, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);
                    objUtil.setAttributeInBlock(objBlk, "DATA", m_Prjd.DATA_CREAZIONE);

                    blkPath = basePath + blkPath + ".dwg";

                    if (File.Exists(blkPath))
                    {
                        pt = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
                        objBlk = m_doc.ModelSpace.InsertBlock(pt, blkPath, 1.0, 1.0, 1.0, 0.0);
                    }
                    else
                    {
                        MessageBox.Show("(1005) " + objUtil.GetResourceString("ErrorInsertIn", new string[] { blkPath }));
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Places the custom logo 5 left of and 292 below the frame origin, only when the logo
        /// option is on and __LOGO_PERS__.dwg exists.
        /// </summary>
        private void InsertLogo(Point ptTitleBlock)
        {
            string m_insertLogoFilePath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\__LOGO_PERS__.dwg");
            if (m_insertLogo && File.Exists(m_insertLogoFilePath))
            {
                // Inserisce Logo
                Point ptLogo = m_pcadApp.Library.CreatePoint(ptTitleBlock.x - 5.0, ptTitleBlock.y - 292.0);
                m_doc.ModelSpace.InsertBlock(ptLogo, m_insertLogoFilePath, 1.0, 1.0, 1.0, 0.0);
            }
        }

        // Restituisci se c'è stato un errore nel processo
        public bool errorResult()
        {
            return m_errorResult;
        }

        // Restituisce l'ultimo foglio valido creato
        public int getLastValidSheetNum()
        {
            return m_sheetNumber;
        }

        // Costruttore
        public clSctManager(SeldeVia.Application cadapp, clPdf objPdf, string basePath, string inKnx, string outDwg, bool insLogo)
        {
            m_pcadApp = cadapp;
            m_exeFolder = basePath;
            m_outDrawing = outDwg;
            m_inDataFile = inKnx;
            m_objPdf = objPdf;
            m_templateDrawing = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\Blocchi\\SctTemplate.dwg");
            m_currentX = m_baseX;
            m_currentY = m_baseY;
            m_sheetNumber = 1;
            m_insertLogo = insLogo;
        }

        /// <summary>
        /// One slot of an item. Every field defaults to "" (MOVE_X to 0.0), so the "!= \"\"" checks
        /// elsewhere mean "not given in the data file".
        /// </summary>
        private class clPNLT
        {
            public string SIGLA01 = "";
            public string SIGLA02 = "";
            public string SIGLA03 = "";
            public string COD01 = "";
            public string COD02 = "";
            public string COD03 = "";
            public string DESC_ESTESA = "";
            public string POSIZIONE = "";
            public string MAIN_BLK = "";
            public string CONN_BLK = "";
            public string CONN_BLK_VALUES = "";
            public double MOVE_X = 0.0;
            public string MOLTIPLICATORE = "";
            public string DESCRIZIONE = "";
            public clPNLT()
            {
            }
        }

        private class clCaldaia
        {
            public string NOME = "";
            public List<clPNLT> Items = new List<clPNLT>();
            public clCaldaia(string name)
            {
                // Exactly 100 slots are created up front, so index keys 0..99 can be assigned in
                // any order. A larger index would fall outside the list.
                for (int indx = 0; indx < 100; indx++)
                {
                    Items.Add(new clPNLT());
                }
                NOME = name;
            }
        }
        private class clGruppoCaldaie
        {
            public string GRUPPO = "";
            public List<clCaldaia> Items = new List<clCaldaia>();
            public clGruppoCaldaie(string name)
            {
                GRUPPO = name;
            }
        }


        /// <summary>
        /// Project data for the title blocks. Every field defaults to "", and compileSheetInfos
        /// leaves the template's attribute untouched for an empty field.
        /// </summary>
        private class clPRJD
        {
            public string NOME_FILE = "";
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
            public string INTESTAZIONE = "";
            public string INTESTAZIONE2 = "";
            public string INTESTAZIONE3 = "";
            public string INTESTAZIONE4 = "";
            public string SCHEMI_TIPICI = "";
            // Totali KNX
            public string TOT_AI = "";                      // Totale Ingressi analogici
            public string TOT_DI = "";                      // Totale Ingressi digitali
            public string TOT_AO = "";                      // Totale Uscite analogiche
            public string TOT_DO = "";                      // Totale Uscite digitali
            public string TOT_PL = "";                      // Totale PL

            public string NUM_FANCOIL = "";

            public clPRJD()
            {
            }
        }

        // Esecuzione
        public bool exec(FormProgress fp, int dwgVersion, int language)
        {
            clUtility objUtil = new clUtility();
            // Carica il file dei dati 
            fp.setProgress(1);
            fp.setLabel(objUtil.GetResourceString("DataLoad"));
            loadDataFile();

            // Crea nuovo disegno
            fp.setProgress(2);
            fp.setLabel(objUtil.GetResourceString("MakeNewDrawing"));
            if (!ceateNewDrawing())
            {
                return false;
            }

            // Tavole iniziali
            fp.setProgress(3);
            fp.setLabel(objUtil.GetResourceString("MakeIntro"));
            ceateIntroSheets();

            // Vai alla riga successiva
            m_currentY += m_sheetsDistanceY;

            // Schemi caldaie
            fp.setProgress(4);
            fp.setLabel(objUtil.GetResourceString("MakeScheme"));
            // Sections are drawn in this fixed order. Each readCaldaie call replaces the groups of
            // the previous one, so every section must be drawn right after it is read.
            if (readCaldaie(".CALDAIE", ".END CALDAIE"))
            {
                // Each present section starts on a new row. Its first sheet lands at m_baseX.
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".GRUPPI_FRIGO", ".END GRUPPI_FRIGO"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".POMPE_DI_CALORE", ".END POMPE_DI_CALORE"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }

            if (readCaldaie(".POLIVALENTI", ".END POLIVALENTI"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".TELERISCALDAMENTO", ".END TELERISCALDAMENTO"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".CALDO", ".END CALDO"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".FREDDO", ".END FREDDO"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".CALDO_FREDDO", ".END CALDO_FREDDO"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".ACS", ".END ACS"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".CENTRALE_IDRICA", ".END CENTRALE_IDRICA"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".STACCO_DI_PIANO", ".END STACCO_DI_PIANO"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }
            if (readCaldaie(".CONTROLLER", ".END CONTROLLER"))
            {
                setToNextRowSheet();
                ceateSchSheetsCaldaie();
            }



            // Typical sheets continue on the current row after the last section, without a row
            // change; with no section they start on the row below the intro sheets.
            fp.setProgress(4);
            fp.setLabel(objUtil.GetResourceString("MakeTip"));
            if (m_currentY > m_baseY)
            {
                setToNextRowSheet();
            }
            ceateTipicSheets();

            fp.setProgress(5);
            resetLastNumFogSeg(objUtil);
            fp.setLabel(objUtil.GetResourceString("SetLanguage"));
            fp.setProgress(6);
            clUtility.setLanguage(m_doc, language);
            fp.setLabel(objUtil.GetResourceString("Saving"));
            fp.setProgress(6);
            saveDrawing(dwgVersion);

            fp.setProgress(7);
            deleteDataFile();
            return true;
        }
    }
}
