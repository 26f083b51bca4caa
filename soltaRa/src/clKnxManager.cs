/*
 * Turns a line-based data file into a multi-sheet CAD drawing. loadDataFile reads a .PRJD project
 * block into m_Prjd and each .ECOL … .END ECOL block into an entry in m_Ecols. exec then copies a
 * template to the output path and opens it. It lays out two intro sheets, schema sheets of up to
 * nine entries each, one functional sheet per entry that has a DWG value, and five blank sheets,
 * then saves and deletes the input file. Every sheet is placed from the shared cursor
 * m_currentX/m_currentY/m_sheetNumber, which setToNextSheet advances, so the sheet builders must
 * run in the order exec calls them.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Collections.Generic;
using System.Windows.Forms;
using SeldeVia;

namespace soltaRa
{
	public class clKnxManager
	{
		/// <summary>
		/// Horizontal and vertical spacing between sheet origins in model space; one step right
		/// adds 450, one new row subtracts 330 from Y.
		/// </summary>
		const double m_sheetsDistanceX = 450;
		const double m_sheetsDistanceY = 330;
		/// <summary>
		/// Origin of sheet 1; later rows sit below it because rows step downward in Y.
		/// </summary>
		const double m_baseX = 16;
		const double m_baseY = 1995;

		/// <summary>
		/// Cursor shared by all sheet builders: the origin and number of the sheet currently being
		/// drawn.
		/// </summary>
		double m_currentX;
		double m_currentY;
		int m_sheetNumber;

		string m_exeFolder;

		string m_outDrawing;
		string m_inDataFile;
		string m_templateDrawing;

		/// <summary>
		/// Every raw line of the data file, appended in reading order, including block markers.
		/// </summary>
		List<string> m_dataLines = new List<string>();

		List<clSheet> m_Sheets = new List<clSheet>();

		List<clECOL> m_Ecols = new List<clECOL>();

		clPRJD m_Prjd = new clPRJD();

		bool m_insertLogo;

		SeldeVia.Application m_pcadApp;
		SeldeVia.Document m_doc;
		clPdf m_objPdf;

		/// <summary>
		/// Set by ceateNewDrawing or saveDrawing when a CAD operation throws; read through
		/// errorResult().
		/// </summary>
		bool m_errorResult;

		/// <summary>
		/// Only stores settings and resolves the template path; the data file is neither opened nor
		/// read until exec runs.
		/// </summary>
		public clKnxManager(SeldeVia.Application cadapp, clPdf objPdf, string basePath, string inKnx, string outDwg, bool insLogo)
		{
			m_pcadApp = cadapp;
			m_exeFolder = basePath;

			m_outDrawing = outDwg;
			m_inDataFile = inKnx;

			m_objPdf = objPdf;

			m_templateDrawing = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\Blocchi\\knxTemplate.dwg");

			// Base Point
			m_currentX = m_baseX;
			m_currentY = m_baseY;
			m_sheetNumber = 1;

			m_insertLogo = insLogo;
		}

		/// <summary>
		/// Runs the whole build in a fixed order, updating the progress form before each step. It
		/// returns true even when a step failed, so callers check errorResult() instead. Only a
		/// failure to create the drawing stops it early, because every later step works on m_doc.
		/// </summary>
		public bool exec(FormProgress fp, int dwgVersion, int language)
		{
			clUtility utL = new clUtility();

			fp.setProgress(1);
			fp.setLabel(utL.GetResourceString("DataLoad"));
			loadDataFile();

			fp.setProgress(2);
			fp.setLabel(utL.GetResourceString("MakeNewDrawing"));
			ceateNewDrawing();
			if (m_errorResult)
				return true;

			fp.setProgress(3);
			fp.setLabel(utL.GetResourceString("MakeIntro"));
			ceateIntroSheets();

			fp.setProgress(4);
			fp.setLabel(utL.GetResourceString("MakeScheme"));
			ceateSchSheets();

			// The scheme and functional-sheet steps both report progress 4, and the language and
			// save steps both report 6.
			fp.setProgress(4);
			fp.setLabel(utL.GetResourceString("MakeTip"));
			ceateKnxSheets();

			fp.setProgress(5);
			fp.setLabel(utL.GetResourceString("MakeFree"));
			ceateFreeSheets();

			fp.setLabel(utL.GetResourceString("SetLanguage"));
			fp.setProgress(6);
			clUtility.setLanguage(m_doc, language);

			fp.setLabel(utL.GetResourceString("Saving"));
			fp.setProgress(6);
			saveDrawing(dwgVersion);

			fp.setProgress(7);
			fp.setLabel(utL.GetResourceString("DeleteTempKnx"));
			deleteDataFile();

			return true;
		}

		/// <summary>
		/// Advances the sheet number and moves the cursor to that sheet's origin. Sheets 1–2 form
		/// the first row, and from sheet 3 rows hold five sheets. Trace from (16,1995): sheet 2 → X
		/// 466; sheet 3 → X 16, Y 1665; sheets 4–7 → X 466, 916, 1366, 1816; sheet 8 → X 16, Y
		/// 1335; sheet 13 starts the next row.
		/// </summary>
		bool setToNextSheet(bool isIntroSheet)
		{
			m_sheetNumber++;

			if (m_sheetNumber == 2 && isIntroSheet)
				m_currentX += m_sheetsDistanceX;
			else if (m_sheetNumber == 3) {
				m_currentX = m_baseX;
				m_currentY -= m_sheetsDistanceY;
			}else if( m_sheetNumber > 5 && (((m_sheetNumber - 2) % 5) == 1))  {
				m_currentX = m_baseX;
				m_currentY -= m_sheetsDistanceY;
			}else
				m_currentX += m_sheetsDistanceX;

			return true;
		}

		/// <summary>
		/// Any exception from the delete is caught and ignored, so a file that cannot be removed
		/// leaves the saved drawing and the result unaffected.
		/// </summary>
		bool deleteDataFile()
		{
			try {
				File.Delete(m_inDataFile);
			}
			catch{}

			return true;
		}

		/// <summary>
		/// Parses the data file as UTF-8, one line at a time. A line starting ".PRJD" switches on
		/// project mode. ".ECOL" starts a fresh entry and ends project mode for the rest of the
		/// file, and ".END ECOL" appends the current entry. While a mode is on, "KEY=value" lines
		/// fill the matching field; the value is everything after the first '='. Keys match exactly
		/// and are case-sensitive, unknown keys are ignored, and a repeated key keeps its last
		/// value.
		/// </summary>
		bool loadDataFile()
		{
			bool blockECOL = false;
			bool blockPRJD = false;
			clECOL ecol = new clECOL();

			m_dataLines.Clear();
			// NOME_FILE comes from the output file name, not from the data file; no PRJD key
			// overwrites it.
			m_Prjd.NOME_FILE = Path.GetFileName(m_outDrawing);
			StreamReader dataKnx = new StreamReader(m_inDataFile, Encoding.UTF8);

			while (dataKnx.Peek() >= 0) {
				string line = dataKnx.ReadLine();

				// Length > 4 guards Substring(0, 5) against lines shorter than the marker.
				if(line.Length > 4 && line.Substring(0, 5) == ".PRJD") {
					blockPRJD = true;
				}

				// A new clECOL is created for each block, so entries added to m_Ecols never share
				// an object.
				if (line.Length >= 5 && line.Substring(0, 5) == ".ECOL") {
					ecol = new clECOL();
					blockECOL = true;
					blockPRJD = false;
				}
				else if (line.Length >= 9 && line.Substring(0, 9) == ".END ECOL") {
					m_Ecols.Add(ecol);
					blockECOL = false;
				}

				// Entry keys are checked before project keys, and project mode is already off
				// inside any .ECOL block, so an entry line never lands in m_Prjd.
				if(blockECOL) {
					int indx = line.IndexOf('=');
					if (indx > -1) {
						string idxString = line.Substring(0, indx);
						string valString = line.Substring(indx + 1);

						switch (idxString) {
							case "XAML": ecol.XAML = valString; break;
							case "DWG": ecol.DWG = valString; break;
							case "CONTATTI": ecol.CONTATTI = valString; break;
							case "INDIRIZZO": ecol.INDIRIZZO = valString; break;
							case "COLLEGAMENTO": ecol.COLLEGAMENTO = valString; break;
							case "POSIZIONAMENTO": ecol.POSIZIONAMENTO = valString; break;
							// The data key DESC fills DESC1; DESC2 and DESC3 map by name.
							case "DESC": ecol.DESC1 = valString; break;
							case "DESC2": ecol.DESC2 = valString; break;
							case "DESC3": ecol.DESC3 = valString; break;
							case "CODICE": ecol.CODICE = valString; break;
						}
					}
				}
				else if(blockPRJD) {
					int indx = line.IndexOf('=');
					if (indx > -1) {
						string idxString = line.Substring(0, indx);
						string valString = line.Substring(indx + 1);

						switch (idxString) {
							case "NOME_PROGETTO": m_Prjd.NOME_PROGETTO = valString; break;
							case "RIF_PROGETTO": m_Prjd.RIF_PROGETTO = valString; break;
							case "CLIENTE": m_Prjd.CLIENTE = valString; break;
							case "DATA_CREAZIONE": m_Prjd.DATA_CREAZIONE = valString; break;
							case "TENSIONE": m_Prjd.TENSIONE = valString; break;
							case "TERRA": m_Prjd.TERRA = valString; break;
							case "FREQUENZA": m_Prjd.FREQUENZA = valString; break;
							case "COMMITTENTE": m_Prjd.COMMITTENTE = valString; break;
							case "COMMITTENTE2": m_Prjd.COMMITTENTE2 = valString; break;
							case "COMMITTENTE3": m_Prjd.COMMITTENTE3 = valString; break;
							case "COMMESSA": m_Prjd.COMMESSA = valString; break;
							case "COMMESSA2": m_Prjd.COMMESSA2 = valString; break;
							case "COMMESSA3": m_Prjd.COMMESSA3 = valString; break;
							case "CLIENTE2": m_Prjd.CLIENTE2 = valString; break;
							case "NOME_PROGETTO2": m_Prjd.NOME_PROGETTO2 = valString; break;
							case "IMPIANTO_MONTE": m_Prjd.IMPIANTO_MONTE = valString; break;
							case "IMPIANTO_MONTE2": m_Prjd.IMPIANTO_MONTE2 = valString; break;
							case "IN_SBARRE": m_Prjd.IN_SBARRE = valString; break;
							case "ICC_SBARRE": m_Prjd.ICC_SBARRE = valString; break;
							case "CARPENTERIA": m_Prjd.CARPENTERIA = valString; break;
							case "CLASSE_ISOLAMENTO": m_Prjd.CLASSE_ISOLAMENTO = valString; break;
							case "IP": m_Prjd.IP = valString; break;
							case "PROGETTO": m_Prjd.PROGETTO = valString; break;
							case "ARCHIVIO": m_Prjd.ARCHIVIO = valString; break;
							case "DISEGNATORE": m_Prjd.DISEGNATORE = valString; break;
							case "REVISIONE": m_Prjd.REVISIONE = valString; break;
							case "TAVOLA": m_Prjd.TAVOLA = valString; break;
							// The data key INTESTAZIONE1 fills the field INTESTAZIONE.
							case "INTESTAZIONE1": m_Prjd.INTESTAZIONE = valString; break;
							case "INTESTAZIONE2": m_Prjd.INTESTAZIONE2 = valString; break;
							case "INTESTAZIONE3": m_Prjd.INTESTAZIONE3 = valString; break;
							case "INTESTAZIONE4": m_Prjd.INTESTAZIONE4 = valString; break;
						}
					}
				}

				m_dataLines.Add(line);
			}

			dataKnx.Close();

			return true;
		}

		/// <summary>
		/// Overwrites any existing output file with a copy of the template and opens that copy, so
		/// all blocks are drawn into the output file itself. On an exception it shows the message
		/// and sets m_errorResult, which makes exec return before any sheet is drawn.
		/// </summary>
		bool ceateNewDrawing()
		{
			clUtility utL = new clUtility();

			try {
				File.Copy(m_templateDrawing, m_outDrawing, true);

				m_doc = m_pcadApp.Documents.Open(m_outDrawing);

				utL.saveDocumentType(m_pcadApp, SheetManagerType.Knx);
			}
			catch (Exception ex) {
				MessageBox.Show("CreateNewDrawing : " + ex.Message);
				m_errorResult = true;
			}

			return true;
		}
		/// <summary>
		/// The int from the caller is cast straight to FileVersions, so it must be a value of that
		/// enum.
		/// </summary>
		bool saveDrawing(int dwgVersion)
		{
			try {
				m_doc.SaveAs(m_outDrawing, (FileVersions)dwgVersion);
			}
			catch (Exception ex) {
				MessageBox.Show(ex.Message);
				m_errorResult = true;
			}

			return true;
		}

		/// <summary>
		/// Places the logo block 5 left of and 292 below the given point. Callers pass the sheet
		/// origin. Nothing is drawn unless logo insertion was requested and the logo file exists.
		/// </summary>
		private void InsertLogo(Point ptTitleBlock)
		{
            string strLogoPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\__LOGO_PERS__.dwg");
            Point ptLogo;

            if (m_insertLogo && File.Exists(strLogoPath))
            {
                ptLogo = m_pcadApp.Library.CreatePoint(ptTitleBlock.x - 5, ptTitleBlock.y - 292);
                BlockInsert bi = m_doc.ModelSpace.InsertBlock(ptLogo, strLogoPath, 1, 1, 1, 0);
            }
		}

        /// <summary>
        /// Draws the first two sheets at the current cursor. Sheet 1 gets the header frame, the
        /// project block and the title block; sheet 2 gets the legend frame and a title block. The
        /// title block sits 16 left of and 305 below each sheet origin, the same offset the other
        /// builders use.
        /// </summary>
        bool ceateIntroSheets()
		{
            string blkPathIntro = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_INTESTAZIONE.dwg");
			string blkPathIntroLegenda = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\FG_LEGENDA.dwg");
			string blkPathTitleThird = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_PROG.dwg");
            string blkPathTitle = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\ATT_tav.dwg");

            BlockInsert dwgBlock;
			Point ptStart;

			clUtility utL = new clUtility();

			ptStart = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
			dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathIntro, 1, 1, 1, 0);
			InsertLogo(ptStart);

			// The project block and the title block share this point, so they overlap on sheet 1.
			ptStart = m_pcadApp.Library.CreatePoint(m_currentX + -16, m_currentY + -305);
			dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathTitleThird, 1, 1, 1, 0);
			// Project attributes are written only for non-empty fields, so an empty field leaves
			// the template's own attribute text in place.
			if (m_Prjd.NOME_PROGETTO != "") utL.setAttributeInBlock(dwgBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);
			// RIF_PROGETTO and PROGETTO both target the PROGETTO attribute; PROGETTO is written
			// second.
			if (m_Prjd.RIF_PROGETTO != "") utL.setAttributeInBlock(dwgBlock, "PROGETTO", m_Prjd.RIF_PROGETTO);
			if (m_Prjd.CLIENTE != "") utL.setAttributeInBlock(dwgBlock, "CLIENTE1", m_Prjd.CLIENTE);
			if (m_Prjd.DATA_CREAZIONE != "") utL.setAttributeInBlock(dwgBlock, "DATA", m_Prjd.DATA_CREAZIONE);
			if (m_Prjd.TENSIONE != "") utL.setAttributeInBlock(dwgBlock, "TENSIONE", m_Prjd.TENSIONE);
			if (m_Prjd.TERRA != "") utL.setAttributeInBlock(dwgBlock, "NEUTRO", m_Prjd.TERRA);
			if (m_Prjd.FREQUENZA != "") utL.setAttributeInBlock(dwgBlock, "FREQUENZA", m_Prjd.FREQUENZA);
			if (m_Prjd.COMMITTENTE != "") utL.setAttributeInBlock(dwgBlock, "COMMITTENTE1", m_Prjd.COMMITTENTE);
			if (m_Prjd.COMMITTENTE2 != "") utL.setAttributeInBlock(dwgBlock, "COMMITTENTE2", m_Prjd.COMMITTENTE2);
			if (m_Prjd.COMMITTENTE3 != "") utL.setAttributeInBlock(dwgBlock, "COMMITTENTE3", m_Prjd.COMMITTENTE3);
			if (m_Prjd.COMMESSA != "") utL.setAttributeInBlock(dwgBlock, "COMMESSA1", m_Prjd.COMMESSA);
			if (m_Prjd.COMMESSA2 != "") utL.setAttributeInBlock(dwgBlock, "COMMESSA2", m_Prjd.COMMESSA2);
			if (m_Prjd.COMMESSA3 != "") utL.setAttributeInBlock(dwgBlock, "COMMESSA3", m_Prjd.COMMESSA3);
			if (m_Prjd.CLIENTE2 != "") utL.setAttributeInBlock(dwgBlock, "CLIENTE2", m_Prjd.CLIENTE2);
			if (m_Prjd.NOME_PROGETTO2 != "") utL.setAttributeInBlock(dwgBlock, "IMPIANTO2", m_Prjd.NOME_PROGETTO2);
			if (m_Prjd.IMPIANTO_MONTE != "") utL.setAttributeInBlock(dwgBlock, "Q_IMP_MONTE1", m_Prjd.IMPIANTO_MONTE);
			if (m_Prjd.IMPIANTO_MONTE2 != "") utL.setAttributeInBlock(dwgBlock, "Q_IMP_MONTE2", m_Prjd.IMPIANTO_MONTE2);
			if (m_Prjd.IN_SBARRE != "") utL.setAttributeInBlock(dwgBlock, "SB_IN", m_Prjd.IN_SBARRE);
			if (m_Prjd.ICC_SBARRE != "") utL.setAttributeInBlock(dwgBlock, "SB_ICC", m_Prjd.ICC_SBARRE);
			if (m_Prjd.CARPENTERIA != "") utL.setAttributeInBlock(dwgBlock, "Q_CARPENTERIA", m_Prjd.CARPENTERIA);
			if (m_Prjd.CLASSE_ISOLAMENTO != "") utL.setAttributeInBlock(dwgBlock, "Q_ISOL", m_Prjd.CLASSE_ISOLAMENTO);
			if (m_Prjd.IP != "") utL.setAttributeInBlock(dwgBlock, "Q_IP", m_Prjd.IP);
			if (m_Prjd.PROGETTO != "") utL.setAttributeInBlock(dwgBlock, "PROGETTO", m_Prjd.PROGETTO);
			if (m_Prjd.ARCHIVIO != "") utL.setAttributeInBlock(dwgBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
			if (m_Prjd.DISEGNATORE != "") utL.setAttributeInBlock(dwgBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
            if (m_Prjd.REVISIONE != "") utL.setAttributeInBlock(dwgBlock, "REVISIONE", m_Prjd.REVISIONE);
            if (m_Prjd.TAVOLA != "") utL.setAttributeInBlock(dwgBlock, "TAVOLA", m_Prjd.TAVOLA);
			if (m_Prjd.INTESTAZIONE != "") utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
			if (m_Prjd.INTESTAZIONE2 != "") utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
			if (m_Prjd.INTESTAZIONE3 != "") utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
			if (m_Prjd.INTESTAZIONE4 != "") utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);


			dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathTitle, 1, 1, 1, 0);

			if (m_Prjd.NOME_PROGETTO != "") utL.setAttributeInBlock(dwgBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);

			// NUMFOG is this sheet's number and NUMFOGSEG the next one, e.g. 1 and 2 here.
			utL.setAttributeInBlock(dwgBlock, "NUMFOG", m_sheetNumber.ToString());
			utL.setAttributeInBlock(dwgBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
			utL.setAttributeInBlock(dwgBlock, "FILE", m_Prjd.NOME_FILE);
			utL.setAttributeInBlock(dwgBlock, "PROGETTO", m_Prjd.PROGETTO);
			utL.setAttributeInBlock(dwgBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
			utL.setAttributeInBlock(dwgBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
			utL.setAttributeInBlock(dwgBlock, "CLIENTE1", m_Prjd.CLIENTE);
			utL.setAttributeInBlock(dwgBlock, "CLIENTE2", m_Prjd.CLIENTE2);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

			utL.setAttributeInBlock(dwgBlock, "DATA", m_Prjd.DATA_CREAZIONE);

			// Moves the cursor to sheet 2 before the legend sheet is drawn.
			setToNextSheet(true);

			ptStart = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
			dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathIntroLegenda, 1, 1, 1, 0);
			InsertLogo(ptStart);

			ptStart = m_pcadApp.Library.CreatePoint(m_currentX + -16, m_currentY + -305);
			dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathTitle, 1, 1, 1, 0);

			if (m_Prjd.NOME_PROGETTO != "") utL.setAttributeInBlock(dwgBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);

			utL.setAttributeInBlock(dwgBlock, "NUMFOG", m_sheetNumber.ToString());
			utL.setAttributeInBlock(dwgBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
			utL.setAttributeInBlock(dwgBlock, "PROGETTO", m_Prjd.PROGETTO);
			utL.setAttributeInBlock(dwgBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
			utL.setAttributeInBlock(dwgBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
			utL.setAttributeInBlock(dwgBlock, "CLIENTE1", m_Prjd.CLIENTE);
			utL.setAttributeInBlock(dwgBlock, "CLIENTE2", m_Prjd.CLIENTE2);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
			utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

			utL.setAttributeInBlock(dwgBlock, "DATA", m_Prjd.DATA_CREAZIONE);

			return true;
		}

        /// <summary>
        /// Draws the entries across schema sheets, nine per sheet. Each entry's symbol block from
        /// ecol.XAML is placed on a row that starts 104 right of and 25 below the sheet origin,
        /// stepping 36 in X per entry. For nine entries the last one sits at +104 + 8·36 = +392.
        /// With no entries, no schema sheet is drawn.
        /// </summary>
        bool ceateSchSheets()
		{
			string blocksPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");
			string blkPathSchema = blocksPath + "KNX_SCHEMA.dwg";
            string blkPathTitle = blocksPath + "ATT_tav.dwg";

            string blkPathXaml = "";
            BlockInsert dwgBlock;
            Point ptStart;
			int cntBlock = 1;
			double posX = 0;
			double posY = 0;

			bool firstSheet = true;

			clUtility utL = new clUtility();
			foreach (clECOL ecol in m_Ecols) {
				// cntBlock reaches 10 only after nine entries on the current sheet. The firstSheet
				// flag opens the first schema sheet for the first entry.
				if (cntBlock > 9 && cntBlock <= m_Ecols.Count || firstSheet) {
					setToNextSheet(false);

					ptStart = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
					dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathSchema, 1, 1, 1, 0);
					InsertLogo(ptStart);

					// The entry row restarts at this position on every new schema sheet.
					posX = m_currentX + 104;
					posY = m_currentY + -25;

					ptStart = m_pcadApp.Library.CreatePoint(m_currentX + -16, m_currentY + -305);
					dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathTitle, 1, 1, 1, 0);

					utL.setAttributeInBlock(dwgBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);
					utL.setAttributeInBlock(dwgBlock, "NUMFOG", m_sheetNumber.ToString());
					utL.setAttributeInBlock(dwgBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
					utL.setAttributeInBlock(dwgBlock, "FILE", m_Prjd.NOME_FILE);
					utL.setAttributeInBlock(dwgBlock, "PROGETTO", m_Prjd.PROGETTO);
					utL.setAttributeInBlock(dwgBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
					utL.setAttributeInBlock(dwgBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
					utL.setAttributeInBlock(dwgBlock, "CLIENTE1", m_Prjd.CLIENTE);
					utL.setAttributeInBlock(dwgBlock, "CLIENTE2", m_Prjd.CLIENTE2);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

					utL.setAttributeInBlock(dwgBlock, "DATA", m_Prjd.DATA_CREAZIONE);

					cntBlock = 1;
					firstSheet = false;
				}

				// The symbol file name is the XAML value plus ".dwg". A missing file is reported
				// in a message box and the loop goes on with the next entry.
				blkPathXaml = blocksPath + ecol.XAML + ".dwg";
				if (File.Exists(blkPathXaml)) {
					ptStart = m_pcadApp.Library.CreatePoint(posX, posY);
					dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathXaml, 1, 1, 1, 0);

					utL.setAttributeInBlock(dwgBlock, "DESCRIZIONE1", ecol.DESC1);
					utL.setAttributeInBlock(dwgBlock, "DESCRIZIONE2", ecol.DESC2);
					utL.setAttributeInBlock(dwgBlock, "DESCRIZIONE3", ecol.DESC3);
					utL.setAttributeInBlock(dwgBlock, "CODICE", ecol.CODICE);
					utL.setAttributeInBlock(dwgBlock, "INDIRIZZO", ecol.INDIRIZZO);
					utL.setAttributeInBlock(dwgBlock, "POSIZIONAMENTO", ecol.POSIZIONAMENTO);
				}else
					MessageBox.Show(utL.GetResourceString ("ErrorInsertIn", new string[] {blkPathXaml}));

				// An optional connection block is drawn at the same point as the symbol.
				if (ecol.COLLEGAMENTO != "") {
					blkPathXaml = blocksPath + ecol.COLLEGAMENTO + ".dwg";
					if (File.Exists(blkPathXaml)) {
						ptStart = m_pcadApp.Library.CreatePoint(posX, posY);
						dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathXaml, 1, 1, 1, 0);
					}
					else
						MessageBox.Show(utL.GetResourceString ("ErrorInsertIn", new string[] {blkPathXaml}));
				}

				// posX and cntBlock advance even when the symbol file was missing, so that entry's
				// slot stays empty.
				posX = posX + 36;
				cntBlock++;
			}
			return true;
		}

		/// <summary>
		/// Adds one functional sheet per entry with a non-empty DWG value, in m_Ecols order. Each
		/// sheet holds the base frame and title block, an optional contacts block, and the entry's
		/// own block, all at the sheet origin except the title block.
		/// </summary>
		bool ceateKnxSheets()
		{
			string blocksPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");
			string blkPathBaseSheet = blocksPath + "KNX_FUNZ.dwg";
			string blkPathContatti = blocksPath + "CONTATTI.dwg";
			string blkPathTitle = blocksPath + "ATT_tav.dwg";

			string blkPathKnx = "";
            BlockInsert dwgBlock;
            Point ptStart;

			clUtility utL = new clUtility();
            int posInString;

			        string descPosStr = "";
        string desCont = "", valCont = "", attName = "";
			int cntECOL = 1;

			foreach (clECOL ecol in m_Ecols) {
				if (ecol.DWG != "") {
					// CONTATTI holds ';'-separated items; cntECOL numbers them from 1 on each
					// sheet.
					string[] cnts = ecol.CONTATTI.Split(';');
					cntECOL = 1;

					// The text before the first ':' in DWG names the block file; "X:Y" gives
					// blocksPath + "X.dwg".
					posInString = ecol.DWG.IndexOf(":");
					blkPathKnx = blocksPath + ecol.DWG.Substring(0, posInString) + ".dwg";

					setToNextSheet(false);
					ptStart = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
					dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathBaseSheet, 1, 1, 1, 0);
					InsertLogo(ptStart);

					ptStart = m_pcadApp.Library.CreatePoint(m_currentX + -16, m_currentY + -305);
					dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathTitle, 1, 1, 1, 0);

					utL.setAttributeInBlock(dwgBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);
               utL.setAttributeInBlock(dwgBlock, "NUMFOG", m_sheetNumber.ToString());
					utL.setAttributeInBlock(dwgBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
					utL.setAttributeInBlock(dwgBlock, "FILE", m_Prjd.NOME_FILE);
					utL.setAttributeInBlock(dwgBlock, "PROGETTO", m_Prjd.PROGETTO);
					utL.setAttributeInBlock(dwgBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
					utL.setAttributeInBlock(dwgBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
					utL.setAttributeInBlock(dwgBlock, "CLIENTE1", m_Prjd.CLIENTE);
					utL.setAttributeInBlock(dwgBlock, "CLIENTE2", m_Prjd.CLIENTE2);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
					utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

					utL.setAttributeInBlock(dwgBlock, "DATA", m_Prjd.DATA_CREAZIONE);

					if (ecol.CONTATTI != "" && cnts.Count() > 0) {
						ptStart = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
						dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathContatti, 1, 1, 1, 0);
						// Each item drops everything up to its first '=' (or nothing if there is
						// none), then splits at the first ':' into description and value.
						// "A=desc:val" gives DESC_CONT_01 = "desc" and VAL_CONT_01 = "val".
						foreach (string cnt in cnts) {
							posInString = cnt.IndexOf('=');
							descPosStr = cnt.Substring(posInString + 1);
							posInString = descPosStr.IndexOf(':');

							if (descPosStr != "" && posInString > -1) {
								desCont = descPosStr.Substring(0, posInString);
								valCont = descPosStr.Substring(posInString + 1);

								// Two-digit numbering, e.g. 3 → "03", matching the attribute tags
								// DESC_CONT_nn and VAL_CONT_nn.
								attName = cntECOL.ToString("D2");

								utL.setAttributeInBlock(dwgBlock, "DESC_CONT_" + attName, desCont);
								utL.setAttributeInBlock(dwgBlock, "VAL_CONT_" + attName, valCont);
							}
							// The counter also advances for items without ':', so an item's
							// attribute pair follows its position in the list, not the count of
							// items written.
							cntECOL++;
						}
					}

					if (File.Exists(blkPathKnx)) {
						ptStart = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
						dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathKnx, 1, 1, 1, 0);

						// Address and position are written only when non-empty; on this block the
						// position attribute is named POS.
						if (ecol.INDIRIZZO != "") utL.setAttributeInBlock(dwgBlock, "INDIRIZZO", ecol.INDIRIZZO);
						if (ecol.POSIZIONAMENTO != "") utL.setAttributeInBlock(dwgBlock, "POS", ecol.POSIZIONAMENTO);
					}
					else
						MessageBox.Show(utL.GetResourceString ("ErrorInsertIn", new string[] {blkPathKnx}));
				}
			}
			return true;
		}

		/// <summary>
		/// Ends the drawing with five blank sheets after the last sheet drawn so far, each with a
		/// frame, logo and title block. The last of them shows "-" as the next sheet number.
		/// </summary>
		bool ceateFreeSheets()
		{
			string blocksPath = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");
			string blkPathTopo = blocksPath + "FG_TOPO.dwg";
			string blkPathTitle = blocksPath + "ATT_tav.dwg";

            BlockInsert dwgBlock;
            Point ptStart;

			clUtility utL = new clUtility();

			int numblk = 5;

			for (int i = 1; i <= numblk; i++) {
				setToNextSheet(false);
				ptStart = m_pcadApp.Library.CreatePoint(m_currentX, m_currentY);
				dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathTopo, 1, 1, 1, 0);
				InsertLogo(ptStart);

				ptStart = m_pcadApp.Library.CreatePoint(m_currentX + -16, m_currentY + -305);
				dwgBlock = m_doc.ModelSpace.InsertBlock(ptStart, blkPathTitle, 1, 1, 1, 0);

				utL.setAttributeInBlock(dwgBlock, "IMPIANTO", m_Prjd.NOME_PROGETTO);
				utL.setAttributeInBlock(dwgBlock, "NUMFOG", m_sheetNumber.ToString());
				// Only the fifth blank sheet has no following sheet, so its NUMFOGSEG gets "-".
				if (i < numblk) utL.setAttributeInBlock(dwgBlock, "NUMFOGSEG", (m_sheetNumber + 1).ToString());
				else utL.setAttributeInBlock(dwgBlock, "NUMFOGSEG", "-");
				utL.setAttributeInBlock(dwgBlock, "FILE", m_Prjd.NOME_FILE);
				utL.setAttributeInBlock(dwgBlock, "PROGETTO", m_Prjd.PROGETTO);
				utL.setAttributeInBlock(dwgBlock, "ARCHIVIO", m_Prjd.ARCHIVIO);
				utL.setAttributeInBlock(dwgBlock, "DISEGNATORE", m_Prjd.DISEGNATORE);
				utL.setAttributeInBlock(dwgBlock, "CLIENTE1", m_Prjd.CLIENTE);
				utL.setAttributeInBlock(dwgBlock, "CLIENTE2", m_Prjd.CLIENTE2);
				utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE1", m_Prjd.INTESTAZIONE);
				utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE2", m_Prjd.INTESTAZIONE2);
				utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE3", m_Prjd.INTESTAZIONE3);
				utL.setAttributeInBlock(dwgBlock, "INTESTAZIONE4", m_Prjd.INTESTAZIONE4);

				utL.setAttributeInBlock(dwgBlock, "DATA", m_Prjd.DATA_CREAZIONE);
			}

			return true;
		}

		public bool errorResult()
		{
			return m_errorResult;
		}

		/// <summary>
		/// After exec this is the number of the last sheet drawn; before exec it is 1.
		/// </summary>
		public int getLastValidSheetNum()
		{
			return m_sheetNumber;
		}

		/// <summary>
		/// One parsed .ECOL entry. Every field starts as "", so a key missing from the data reads
		/// as empty, which the builders test against "".
		/// </summary>
		class clECOL
		{
			public string XAML = "";
			public string COLLEGAMENTO = "";
			public string POSIZIONAMENTO = "";
			public string DESC1 = "";
			public string DESC2 = "";
			public string DESC3 = "";
			public string CODICE = "";
			public string INDIRIZZO = "";
			public string DWG = "";
			public string CONTATTI = "";
		}

		/// <summary>
		/// Project data from the .PRJD block, plus the output file name. Fields default to "" so
		/// the non-empty checks in ceateIntroSheets skip keys the data file omitted.
		/// </summary>
		class clPRJD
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
		}
	}
}
