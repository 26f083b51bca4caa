/*
 * Builds a multi-sheet CAD drawing from a line-based data file. loadDataFile fills m_Prjd (project
 * header with floor and stair lists), m_Devices and m_ConnectionsList. ceateNewDrawing opens a
 * copy of the template. ceateSchSheets lays out one sheet per floor/stair pair in a grid and
 * records the sheet origins in m_Sheets. connectScheetItems resolves each connection against those
 * origins, draws a line when both ends share a sheet, and stores the endpoints with their sheet
 * indexes. insertScheetItems then places device blocks and writes IN/OUT cross-references for
 * connections that span sheets. exec runs these steps in that order, because each one reads state
 * the previous one left.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Windows.Forms;
using SeldeVia;
using System.Runtime.InteropServices;

namespace soltaRa
{
	public class clHvacBManager
	{
		// sheet size and space
		private const double m_sheetsDistanceX = 450.0;
		/// <summary>
		/// Sheet origins are spaced 450 units along X per column and 330 units down per row,
		/// starting from (16, 1995). ceateSchSheets therefore puts the sheet for floor row r and
		/// stair column c at (16 + 450c, 1995 − 330r).
		/// </summary>
		private const double m_sheetsDistanceY = 330.0;
		private const double m_baseX = 16;
		private const double m_baseY = 1995;
		/// <summary>
		/// Holds one entry per floor/stair pair, in creation order. An entry's index in this list
		/// is the sheet index that connectScheetItems stores in fromSheet and toSheet.
		/// </summary>
		private List<clSheetInsPoint> m_Sheets = new List<clSheetInsPoint>();
		/// <summary>
		/// The current sheet origin and sheet number are changed by both ceateSchSheets and
		/// setToNextSheet, so they reflect whichever of those ran last.
		/// </summary>
		private double m_currentX;
		private double m_currentY;
		private int m_sheetNumber;

		// internal layout - items numbers and positions
		private const double m_internalItemsDistanceX = 40;
		/// <summary>
		/// Device cells form a grid inside each sheet. Column x (1-based) sits at sheet X + 6.5839
		/// + 40(x−1), and row y at sheet Y − 13.2263 − 40(y−1). The centre values are the base
		/// values plus 20 and −20. For example, cell (2,3) has its corner at sheet X + 46.5839,
		/// sheet Y − 93.2263, and its centre at +66.5839, −113.2263.
		/// </summary>
		private const double m_internalItemsDistanceY = -40;
		private const double m_internalBaseX = 6.5839;
		private const double m_internalCenterBaseX = 26.5839;
		private const double m_internalBaseY = -13.2263;
		private const double m_internalCenterBaseY = -33.2263;

		// paths
		private string m_exeFolder;
		private string m_outDrawing;
		private string m_inDataFile;
		/// <summary>
		/// Set once in the constructor, from the executable folder passed in as basePath.
		/// </summary>
		private string m_templateDrawing;

		// pelvodex vars
		private SeldeVia.Application m_pcadApp;
		/// <summary>
		/// Stays null until ceateNewDrawing opens the copied template, so every drawing step must
		/// come after that call.
		/// </summary>
		private SeldeVia.Document m_doc;

		// pdf
		private clPdf m_objPdf;

		// collecct data from file
		private List<string> m_ConnectionsList = new List<string>();
		/// <summary>
		/// Each entry is "NODE_B|NODE_A". The part before the bar is therefore the NODE_B endpoint,
		/// and connectScheetItems treats that part as the "from" side.
		/// </summary>
		private List<string> m_dataLines = new List<string>();
		/// <summary>
		/// FLORS and STAIRS remain null unless the data file supplies FLOORS= and STAIRS= lines.
		/// ceateSchSheets loops over both, so they are required.
		/// </summary>
		private clPRJD m_Prjd = new clPRJD();
		private List<clDEVICE> m_Devices = new List<clDEVICE>();
		/// <summary>
		/// Filled by connectScheetItems and read per device by insertScheetItems to build the
		/// IN/OUT attributes.
		/// </summary>
		private List<clConnection> m_Connections = new List<clConnection>();

		// result from f() that does the job
		private bool m_errorResult;

		/// <summary>
		/// Only stores paths and the CAD application. No file is touched until exec runs. The sheet
		/// number starts at 1, which ceateSchSheets relies on to number the first sheet 1.
		/// </summary>
		public clHvacBManager(SeldeVia.Application cadapp, clPdf objPdf, string basePath, string inHvac, string outDwg)
		{
			m_pcadApp = cadapp;
			m_exeFolder = basePath;
			m_outDrawing = outDwg;
			m_inDataFile = inHvac;
			m_objPdf = objPdf;
			m_templateDrawing = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\Blocchi\\HvacBTemplate.dwg");
			m_currentX = clHvacBManager.m_baseX;
			m_currentY = clHvacBManager.m_baseY;
			m_sheetNumber = 1;
		}

		/// <summary>
		/// After ceateSchSheets this equals the number of sheets created. For example, 3 floors × 2
		/// stairs gives 6, because the count starts at 1, is decreased once, and then increases
		/// once per sheet.
		/// </summary>
		public int getLastValidSheetNum()
		{
			return m_sheetNumber;
		}

		/// <summary>
		/// The order of steps matters. Connections need m_Sheets from ceateSchSheets, and the
		/// IN/OUT attributes placed with the items need the sheet indexes stored by
		/// connectScheetItems. Failures in creating or saving set errorResult, one in creating
		/// also stops the run, and the method still returns true, so callers must check errorResult.
		/// </summary>
		public bool exec(FormProgress fp, int dwgVersion, int language)
		{
			// Used only to look up localized labels for the progress form.
			clUtility objList = new clUtility();
			fp.setProgress(1);
			fp.setLabel(objList.GetResourceString("DataLoad"));
			// Must run first, because it fills the floor/stair lists, devices and connection
			// strings that every later step reads.
			loadDataFile();
			fp.setProgress(1);
			fp.setLabel(objList.GetResourceString("MakeNewDrawing"));
			ceateNewDrawing();
			// If the template could not be copied or opened, m_doc is unusable. The run stops here
			// but still removes the input data file.
			if (this.m_errorResult)
			{
				deleteDataFile();
				return true;
			}
			fp.setProgress(2);
			fp.setLabel(objList.GetResourceString("MakeSheets"));
			// Creates m_Sheets, which the connection step needs in order to find sheet origins and
			// indexes.
			ceateSchSheets();
			fp.setProgress(3);
			fp.setLabel(objList.GetResourceString("MakeConnections"));
			// Must come before insertAllScheetsItems, which reads the sheet indexes stored in
			// m_Connections to decide between IN and OUT.
			connectScheetItems();
			fp.setProgress(4);
			fp.setLabel(objList.GetResourceString("InsertObjects"));
			insertAllScheetsItems();
			fp.setProgress(5);
			fp.setLabel(objList.GetResourceString("SetLanguage"));
			fp.setProgress(6);
			// Applied after all blocks are inserted, so it acts on the finished content.
			clUtility.setLanguage(m_doc, language);
			fp.setLabel(objList.GetResourceString("Saving"));
			fp.setProgress(6);
			// A save failure sets m_errorResult, but the data file is still deleted afterwards.
			saveDrawing(dwgVersion);
			fp.setProgress(7);
			fp.setLabel(objList.GetResourceString("DeleteTempHvac"));
			deleteDataFile();
			return true;
		}

		/// <summary>
		/// True if creating or saving the drawing failed. Callers need this because exec itself
		/// returns true in every case.
		/// </summary>
		public bool errorResult()
		{
			return m_errorResult;
		}

		/// <summary>
		/// Moves the origin for the next sheet. Sheet 2 goes 450 to the right of sheet 1. Sheet 3
		/// starts a new row at the base X, 330 lower. After that a new row starts when (n − 2) % 5
		/// == 1, which means at sheets 8, 13, 18 and so on, so each later row holds 5 sheets. Every
		/// other sheet shifts right by 450. The non-short-circuit &amp; evaluates both operands,
		/// which has no side effects here.
		/// </summary>
		private bool setToNextSheet(bool isIntroSheet)
		{
			this.m_sheetNumber = this.m_sheetNumber + 1;
			if (this.m_sheetNumber == 2 & isIntroSheet)
			{
				this.m_currentX = this.m_currentX + m_sheetsDistanceX;
			}
			else if (this.m_sheetNumber == 3)
			{
				this.m_currentX = m_baseX;
				this.m_currentY = this.m_currentY - m_sheetsDistanceY;
			}
			else if (this.m_sheetNumber > 5 & (this.m_sheetNumber - 2) % 5 == 1)
			{
				this.m_currentX = m_baseX;
				this.m_currentY = this.m_currentY - m_sheetsDistanceY;
			}
			else
			{
				this.m_currentX = this.m_currentX + m_sheetsDistanceX;
			}
			return true;
		}

		/// <summary>
		/// Any error from File.Delete is swallowed, so a missing or locked file never interrupts
		/// exec.
		/// </summary>
		private bool deleteDataFile()
		{
			try
			{
				File.Delete(this.m_inDataFile);
			}
			catch
			{
			}
			return true;
		}

		/// <summary>
		/// Reads the file as a line state machine. ".PRJD" switches to project keys. Each
		/// ".APPSERVER", ".CONTROLLER" or ".MACHINE" header starts a new device. ".CONNECTIONS"
		/// switches to connection pairs, and that mode is never left for the rest of the file. A
		/// device is added to m_Devices only when another device header or ".CONNECTIONS" follows
		/// it. Keys are split at the first '=', so a value may itself contain '='.
		/// </summary>
		private bool loadDataFile()
		{
			string strLine;
			string strPropName;
			string strPropVal;
			int assignmentPos;
			bool inDevice = false;
			bool inPrjd = false;
			bool inConnections = false;
			string nodeA = "";
			clDEVICE dev = new clDEVICE();
			this.m_dataLines.Clear();
			// Taken from the output path before parsing, so the FILE attribute always names the
			// drawing being produced.
			this.m_Prjd.NOME_FILE = Path.GetFileName(this.m_outDrawing);
			StreamReader reader = new StreamReader(this.m_inDataFile, Encoding.UTF8);
			while (reader.Peek() >= 0)
			{
				strLine = reader.ReadLine();
				// This is a prefix test, so ".PRJD" alone or ".PRJD" followed by any text both
				// enter project mode.
				if (strLine.Length > 4 && strLine.Substring(0, 5) == ".PRJD")
				{
					inDevice = false;
					inPrjd = true;
				}
				// The length tests are strictly greater than the keyword length. A header must
				// therefore be longer than ".APPSERVER" (10), ".CONTROLLER" (11) or ".MACHINE"
				// (8); a line exactly equal to the keyword does not match.
				if ((strLine.Length > 10 && strLine.Substring(0, 10) == ".APPSERVER") || (strLine.Length > 11 && strLine.Substring(0, 11) == ".CONTROLLER") || (strLine.Length > 8 && strLine.Substring(0, 8) == ".MACHINE"))
				{
					if (inDevice)
					{
						this.m_Devices.Add(dev);
					}
					// The header line itself has no '=', so the new device is filled only by the
					// key lines that follow it.
					dev = new clDEVICE();
					inDevice = true;
					inPrjd = false;
				}
				if (strLine == ".CONNECTIONS")
				{
					if (inDevice)
					{
						this.m_Devices.Add(dev);
					}
					inDevice = false;
					inConnections = true;
				}
				if (inConnections)
				{
					assignmentPos = strLine.IndexOf('=');
					if (assignmentPos > -1)
					{
						strPropName = strLine.Substring(0, assignmentPos);
						strPropVal = strLine.Substring(assignmentPos + 1);
						// NODE_A is remembered until a NODE_B arrives. Each NODE_B then produces
						// one entry using the most recent NODE_A. If no NODE_A has appeared yet,
						// that part is the empty string.
						if (strPropName == "NODE_A")
						{
							nodeA = strPropVal;
						}
						else if (strPropName == "NODE_B")
						{
							this.m_ConnectionsList.Add(strPropVal + "|" + nodeA);
						}
					}
				}
				if (inDevice)
				{
					assignmentPos = strLine.IndexOf('=');
					if (assignmentPos > -1)
					{
						strPropName = strLine.Substring(0, assignmentPos);
						strPropVal = strLine.Substring(assignmentPos + 1);
						switch (strPropName)
						{
							// These keys fill the current device. Unknown keys are ignored, and
							// any field not given stays "".
							case "DWGB":
								dev.BLOCK = strPropVal;
								break;
							case "POS":
								dev.POSITION = strPropVal;
								break;
							case "SIGLATURA":
								dev.SIGLATURA = strPropVal;
								break;
							case "SIGLATURA2":
								dev.SIGLATURA2 = strPropVal;
								break;
							case "SIGLATURA3":
								dev.SIGLATURA3 = strPropVal;
								break;
							case "CODICE_CONTROLLORE":
								dev.CODICE_CONTROLLORE = strPropVal;
								break;
						}
					}
				}
				else if (inPrjd)
				{
					assignmentPos = strLine.IndexOf('=');
					if (assignmentPos > -1)
					{
						strPropName = strLine.Substring(0, assignmentPos);
						strPropVal = strLine.Substring(assignmentPos + 1);
						switch (strPropName)
						{
							case "FLOORS":
								// Split on commas without trimming. Any spaces stay in the names
								// and must match the floor part of device POSITION values exactly.
								this.m_Prjd.FLORS = strPropVal.Split(',');
								break;
							case "STAIRS":
								this.m_Prjd.STAIRS = strPropVal.Split(',');
								break;
							case "NOME_PROGETTO":
								this.m_Prjd.NOME_PROGETTO = strPropVal;
								break;
							case "RIF_PROGETTO":
								this.m_Prjd.RIF_PROGETTO = strPropVal;
								break;
							case "CLIENTE":
								this.m_Prjd.CLIENTE = strPropVal;
								break;
							case "DATA_CREAZIONE":
								this.m_Prjd.DATA_CREAZIONE = strPropVal;
								break;
							case "TENSIONE":
								this.m_Prjd.TENSIONE = strPropVal;
								break;
							case "TERRA":
								this.m_Prjd.TERRA = strPropVal;
								break;
							case "FREQUENZA":
								this.m_Prjd.FREQUENZA = strPropVal;
								break;
							case "COMMITTENTE":
								this.m_Prjd.COMMITTENTE = strPropVal;
								break;
							case "COMMITTENTE2":
								this.m_Prjd.COMMITTENTE2 = strPropVal;
								break;
							case "COMMITTENTE3":
								this.m_Prjd.COMMITTENTE3 = strPropVal;
								break;
							case "COMMESSA":
								this.m_Prjd.COMMESSA = strPropVal;
								break;
							case "COMMESSA2":
								this.m_Prjd.COMMESSA2 = strPropVal;
								break;
							case "COMMESSA3":
								this.m_Prjd.COMMESSA3 = strPropVal;
								break;
							case "CLIENTE2":
								this.m_Prjd.CLIENTE2 = strPropVal;
								break;
							case "NOME_PROGETTO2":
								this.m_Prjd.NOME_PROGETTO2 = strPropVal;
								break;
							case "IMPIANTO_MONTE":
								this.m_Prjd.IMPIANTO_MONTE = strPropVal;
								break;
							case "IMPIANTO_MONTE2":
								this.m_Prjd.IMPIANTO_MONTE2 = strPropVal;
								break;
							case "IN_SBARRE":
								this.m_Prjd.IN_SBARRE = strPropVal;
								break;
							case "ICC_SBARRE":
								this.m_Prjd.ICC_SBARRE = strPropVal;
								break;
							case "CARPENTERIA":
								this.m_Prjd.CARPENTERIA = strPropVal;
								break;
							case "CLASSE_ISOLAMENTO":
								this.m_Prjd.CLASSE_ISOLAMENTO = strPropVal;
								break;
							case "IP":
								this.m_Prjd.IP = strPropVal;
								break;
							case "PROGETTO":
								this.m_Prjd.PROGETTO = strPropVal;
								break;
							case "ARCHIVIO":
								this.m_Prjd.ARCHIVIO = strPropVal;
								break;
							case "DISEGNATORE":
								this.m_Prjd.DISEGNATORE = strPropVal;
								break;
							case "REVISIONE":
								this.m_Prjd.REVISIONE = strPropVal;
								break;
							case "TAVOLA":
								this.m_Prjd.TAVOLA = strPropVal;
								break;
							// The file key INTESTAZIONE1 fills the field named INTESTAZIONE.
							case "INTESTAZIONE1":
								this.m_Prjd.INTESTAZIONE = strPropVal;
								break;
							case "INTESTAZIONE2":
								this.m_Prjd.INTESTAZIONE2 = strPropVal;
								break;
							case "INTESTAZIONE3":
								this.m_Prjd.INTESTAZIONE3 = strPropVal;
								break;
							case "INTESTAZIONE4":
								this.m_Prjd.INTESTAZIONE4 = strPropVal;
								break;
						}
					}
				}
				// Every line, including section headers, is kept in m_dataLines.
				this.m_dataLines.Add(strLine);
			}
			reader.Close();
			return true;
		}

		/// <summary>
		/// Overwrites any existing output file with the template, then opens that copy, so the
		/// template itself is never modified. Any exception is shown to the user and only sets
		/// m_errorResult.
		/// </summary>
		private bool ceateNewDrawing()
		{
			clUtility objUtility = new clUtility();
			try
			{
				File.Copy(this.m_templateDrawing, this.m_outDrawing, true);
				this.m_doc = this.m_pcadApp.Documents.Open(this.m_outDrawing);
				objUtility.saveDocumentType(this.m_pcadApp, SheetManagerType.Hvac);
			}
			catch (Exception ex)
			{
				MessageBox.Show("CreateNewDrawing : " + ex.Message);
				this.m_errorResult = true;
			}
			return true;
		}

		/// <summary>
		/// Zooms to extents before saving so the file opens showing all sheets. dwgVersion is cast
		/// directly to FileVersions, so callers must pass one of that enum's values.
		/// </summary>
		private bool saveDrawing(int dwgVersion)
		{
			try
			{
				this.m_doc.ActiveViewport.ZoomExtents();
				this.m_doc.SaveAs(this.m_outDrawing, (FileVersions)dwgVersion);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
				this.m_errorResult = true;
			}
			return true;
		}

		/// <summary>
		/// Fills the project title block. Each attribute is written only when its field is
		/// non-empty, so empty fields keep the block's own default. PROGETTO is written twice,
		/// first from RIF_PROGETTO and then from PROGETTO. With "R1" and "P1" the attribute ends as
		/// "P1".
		/// </summary>
		private void compileProjectInfos(BlockInsert blk)
		{
			clUtility objUtility = new clUtility();
			if (this.m_Prjd.NOME_PROGETTO != "")
			{
				objUtility.setAttributeInBlock(blk, "IMPIANTO", this.m_Prjd.NOME_PROGETTO);
			}
			if (this.m_Prjd.RIF_PROGETTO != "")
			{
				objUtility.setAttributeInBlock(blk, "PROGETTO", this.m_Prjd.RIF_PROGETTO);
			}
			if (this.m_Prjd.CLIENTE != "")
			{
				objUtility.setAttributeInBlock(blk, "CLIENTE1", this.m_Prjd.CLIENTE);
			}
			if (this.m_Prjd.CLIENTE2 != "")
			{
				objUtility.setAttributeInBlock(blk, "CLIENTE2", this.m_Prjd.CLIENTE2);
			}
			if (this.m_Prjd.DATA_CREAZIONE != "")
			{
				objUtility.setAttributeInBlock(blk, "DATA", this.m_Prjd.DATA_CREAZIONE);
			}
			if (this.m_Prjd.TENSIONE != "")
			{
				objUtility.setAttributeInBlock(blk, "TENSIONE", this.m_Prjd.TENSIONE);
			}
			// The TERRA field fills the attribute named NEUTRO.
			if (this.m_Prjd.TERRA != "")
			{
				objUtility.setAttributeInBlock(blk, "NEUTRO", this.m_Prjd.TERRA);
			}
			if (this.m_Prjd.FREQUENZA != "")
			{
				objUtility.setAttributeInBlock(blk, "FREQUENZA", this.m_Prjd.FREQUENZA);
			}
			if (this.m_Prjd.COMMITTENTE != "")
			{
				objUtility.setAttributeInBlock(blk, "COMMITTENTE1", this.m_Prjd.COMMITTENTE);
			}
			if (this.m_Prjd.COMMITTENTE2 != "")
			{
				objUtility.setAttributeInBlock(blk, "COMMITTENTE2", this.m_Prjd.COMMITTENTE2);
			}
			if (this.m_Prjd.COMMITTENTE3 != "")
			{
				objUtility.setAttributeInBlock(blk, "COMMITTENTE3", this.m_Prjd.COMMITTENTE3);
			}
			if (this.m_Prjd.COMMESSA != "")
			{
				objUtility.setAttributeInBlock(blk, "COMMESSA1", this.m_Prjd.COMMESSA);
			}
			if (this.m_Prjd.COMMESSA2 != "")
			{
				objUtility.setAttributeInBlock(blk, "COMMESSA2", this.m_Prjd.COMMESSA2);
			}
			if (this.m_Prjd.COMMESSA3 != "")
			{
				objUtility.setAttributeInBlock(blk, "COMMESSA3", this.m_Prjd.COMMESSA3);
			}
			if (this.m_Prjd.NOME_PROGETTO2 != "")
			{
				objUtility.setAttributeInBlock(blk, "IMPIANTO2", this.m_Prjd.NOME_PROGETTO2);
			}
			if (this.m_Prjd.IMPIANTO_MONTE != "")
			{
				objUtility.setAttributeInBlock(blk, "Q_IMP_MONTE1", this.m_Prjd.IMPIANTO_MONTE);
			}
			if (this.m_Prjd.IMPIANTO_MONTE2 != "")
			{
				objUtility.setAttributeInBlock(blk, "Q_IMP_MONTE2", this.m_Prjd.IMPIANTO_MONTE2);
			}
			if (this.m_Prjd.IN_SBARRE != "")
			{
				objUtility.setAttributeInBlock(blk, "SB_IN", this.m_Prjd.IN_SBARRE);
			}
			if (this.m_Prjd.ICC_SBARRE != "")
			{
				objUtility.setAttributeInBlock(blk, "SB_ICC", this.m_Prjd.ICC_SBARRE);
			}
			if (this.m_Prjd.CARPENTERIA != "")
			{
				objUtility.setAttributeInBlock(blk, "Q_CARPENTERIA", this.m_Prjd.CARPENTERIA);
			}
			if (this.m_Prjd.CLASSE_ISOLAMENTO != "")
			{
				objUtility.setAttributeInBlock(blk, "Q_ISOL", this.m_Prjd.CLASSE_ISOLAMENTO);
			}
			if (this.m_Prjd.IP != "")
			{
				objUtility.setAttributeInBlock(blk, "Q_IP", this.m_Prjd.IP);
			}
			if (this.m_Prjd.PROGETTO != "")
			{
				objUtility.setAttributeInBlock(blk, "PROGETTO", this.m_Prjd.PROGETTO);
			}
			if (this.m_Prjd.ARCHIVIO != "")
			{
				objUtility.setAttributeInBlock(blk, "ARCHIVIO", this.m_Prjd.ARCHIVIO);
			}
			if (this.m_Prjd.DISEGNATORE != "")
			{
				objUtility.setAttributeInBlock(blk, "DISEGNATORE", this.m_Prjd.DISEGNATORE);
			}
			if (this.m_Prjd.REVISIONE != "")
			{
				objUtility.setAttributeInBlock(blk, "REVISIONE", this.m_Prjd.REVISIONE);
			}
			if (this.m_Prjd.TAVOLA != "")
			{
				objUtility.setAttributeInBlock(blk, "TAVOLA", this.m_Prjd.TAVOLA);
			}
			if (this.m_Prjd.INTESTAZIONE != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE1", this.m_Prjd.INTESTAZIONE);
			}
			if (this.m_Prjd.INTESTAZIONE2 != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE2", this.m_Prjd.INTESTAZIONE2);
			}
			if (this.m_Prjd.INTESTAZIONE3 != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE3", this.m_Prjd.INTESTAZIONE3);
			}
			if (this.m_Prjd.INTESTAZIONE4 != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE4", this.m_Prjd.INTESTAZIONE4);
			}
		}

		/// <summary>
		/// Fills the per-sheet title block with a subset of the project fields plus the output file
		/// name. It skips empty fields in the same way as compileProjectInfos.
		/// </summary>
		private void compileSheetInfos(BlockInsert blk)
		{
			clUtility objUtility = new clUtility();
			if (this.m_Prjd.NOME_FILE != "")
			{
				objUtility.setAttributeInBlock(blk, "FILE", this.m_Prjd.NOME_FILE);
			}
			if (this.m_Prjd.PROGETTO != "")
			{
				objUtility.setAttributeInBlock(blk, "PROGETTO", this.m_Prjd.PROGETTO);
			}
			if (this.m_Prjd.ARCHIVIO != "")
			{
				objUtility.setAttributeInBlock(blk, "ARCHIVIO", this.m_Prjd.ARCHIVIO);
			}
			if (this.m_Prjd.DATA_CREAZIONE != "")
			{
				objUtility.setAttributeInBlock(blk, "DATA", this.m_Prjd.DATA_CREAZIONE);
			}
			if (this.m_Prjd.DISEGNATORE != "")
			{
				objUtility.setAttributeInBlock(blk, "DISEGNATORE", this.m_Prjd.DISEGNATORE);
			}
			if (this.m_Prjd.CLIENTE != "")
			{
				objUtility.setAttributeInBlock(blk, "CLIENTE1", this.m_Prjd.CLIENTE);
			}
			if (this.m_Prjd.CLIENTE2 != "")
			{
				objUtility.setAttributeInBlock(blk, "CLIENTE2", this.m_Prjd.CLIENTE2);
			}
			if (this.m_Prjd.INTESTAZIONE != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE1", this.m_Prjd.INTESTAZIONE);
			}
			if (this.m_Prjd.INTESTAZIONE2 != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE2", this.m_Prjd.INTESTAZIONE2);
			}
			if (this.m_Prjd.INTESTAZIONE3 != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE3", this.m_Prjd.INTESTAZIONE3);
			}
			if (this.m_Prjd.INTESTAZIONE4 != "")
			{
				objUtility.setAttributeInBlock(blk, "INTESTAZIONE4", this.m_Prjd.INTESTAZIONE4);
			}
			if (this.m_Prjd.NOME_PROGETTO != "")
			{
				objUtility.setAttributeInBlock(blk, "IMPIANTO", this.m_Prjd.NOME_PROGETTO);
			}
			if (this.m_Prjd.NOME_PROGETTO2 != "")
			{
				objUtility.setAttributeInBlock(blk, "IMPIANTO2", this.m_Prjd.NOME_PROGETTO2);
			}
			if (this.m_Prjd.TAVOLA != "")
			{
				objUtility.setAttributeInBlock(blk, "TAVOLA", this.m_Prjd.TAVOLA);
			}
		}

		/// <summary>
		/// Draws the header sheet at the current origin and the legend sheet at the next origin.
		/// Each gets a title block 16 left of and 305 below its origin, the same offset
		/// ceateSchSheets uses. The project-attribute block and the title block are inserted at the
		/// same point on the header sheet.
		/// </summary>
		private bool ceateIntroSheets()
		{
			string strIntestaz;
			string strLegen;
			string strNameAttr;
			string strTAv;
			BlockInsert bPolyLine;
			Point insPoint;
			strIntestaz = clUtility.Conver_BlocchiToCAD(this.m_exeFolder + "\\blocchi\\FG_INTESTAZIONE.dwg");
			strLegen = clUtility.Conver_BlocchiToCAD(this.m_exeFolder + "\\blocchi\\FG_LEGENDA.dwg");
			strNameAttr = clUtility.Conver_BlocchiToCAD(this.m_exeFolder + "\\blocchi\\ATT_PROG_hvac.dwg");
			strTAv = clUtility.Conver_BlocchiToCAD(this.m_exeFolder + "\\blocchi\\ATT_tav.dwg");
			clUtility objUtility = new clUtility();
			insPoint = this.m_pcadApp.Library.CreatePoint(this.m_currentX, this.m_currentY);
			bPolyLine = this.m_doc.ModelSpace.InsertBlock(insPoint, strIntestaz, 1, 1, 1, 0);
			insPoint = this.m_pcadApp.Library.CreatePoint(this.m_currentX + -16, this.m_currentY + -305);
			bPolyLine = this.m_doc.ModelSpace.InsertBlock(insPoint, strNameAttr, 1, 1, 1, 0);
			compileProjectInfos(bPolyLine);
			bPolyLine = this.m_doc.ModelSpace.InsertBlock(insPoint, strTAv, 1, 1, 1, 0);
			// NUMFOGSEG is the number of the following sheet, so the title blocks chain to each
			// other.
			objUtility.setAttributeInBlock(bPolyLine, "NUMFOG", this.m_sheetNumber.ToString());
			objUtility.setAttributeInBlock(bPolyLine, "NUMFOGSEG", (this.m_sheetNumber + 1).ToString());
			compileSheetInfos(bPolyLine);
			// Advances the sheet number and origin so the legend lands beside the header sheet.
			this.setToNextSheet(true);
			insPoint = this.m_pcadApp.Library.CreatePoint(this.m_currentX, this.m_currentY);
			bPolyLine = this.m_doc.ModelSpace.InsertBlock(insPoint, strLegen, 1, 1, 1, 0);
			insPoint = this.m_pcadApp.Library.CreatePoint(this.m_currentX + -16, this.m_currentY + -305);
			bPolyLine = this.m_doc.ModelSpace.InsertBlock(insPoint, strTAv, 1, 1, 1, 0);
			objUtility.setAttributeInBlock(bPolyLine, "NUMFOG", this.m_sheetNumber.ToString());
			objUtility.setAttributeInBlock(bPolyLine, "NUMFOGSEG", (this.m_sheetNumber + 1).ToString());
			compileSheetInfos(bPolyLine);
			return true;
		}

		/// <summary>
		/// Each stored "B|A" string is split into two endpoints of the form floor_stair_col_row.
		/// Every endpoint must have four parts with integer col and row, otherwise indexing or
		/// int.Parse throws. The sheet search keeps the last matching entry. If nothing matches,
		/// the index stays 1 and the coordinates keep the previous connection's values (zero on the
		/// first pass), because vectA and vectB are reused across iterations.
		/// </summary>
		private void connectScheetItems()
		{
			int posComma;
			int sheetA = 0;
			int sheetB = 0;
			int sheetIndex = 0;
			double[] vectA = new double[2];
			double[] vectB = new double[2];
			double pointAX;
			double pointAY;
			double pointBX;
			double pointBY;
			Point cadPnt;
			Point cadPnt2;
			string strA;
			string strB;
			string[] strA_vect;
			string[] strB_vect;
			foreach (string strConn in this.m_ConnectionsList)
			{
				posComma = strConn.IndexOf('|');
				if (posComma > -1)
				{
					strA = strConn.Substring(0, posComma);
					strB = strConn.Substring(posComma + 1, strConn.Length - posComma - 1);
					strA_vect = strA.Split("_".ToCharArray());
					strB_vect = strB.Split("_".ToCharArray());
					sheetIndex = 0;
					sheetA = 1;
					sheetB = 1;
					foreach (clSheetInsPoint insPnt in m_Sheets)
					{
						if (strA_vect[0] == insPnt.floorName && strA_vect[1] == insPnt.stairName)
						{
							vectA[0] = insPnt.x;
							vectA[1] = insPnt.y;
							sheetA = sheetIndex;
						}
						if (strB_vect[0] == insPnt.floorName && strB_vect[1] == insPnt.stairName)
						{
							vectB[0] = insPnt.x;
							vectB[1] = insPnt.y;
							sheetB = sheetIndex;
						}
						sheetIndex = sheetIndex + 1;
					}
					// Targets the centre of the device cell. For "P1_S2_3_2" on a sheet at (466,
					// 1995): X = 466 + 6.5839 + 2·40 + 20 = 572.5839 and Y = 1995 − 13.2263 − 40 −
					// 20 = 1921.7737.
					pointAX = vectA[0] + m_internalBaseX + (int.Parse(strA_vect[2]) - 1) * m_internalItemsDistanceX + 20;
					pointAY = vectA[1] + m_internalBaseY + (int.Parse(strA_vect[3]) - 1) * m_internalItemsDistanceY + -20;
					pointBX = vectB[0] + m_internalBaseX + (int.Parse(strB_vect[2]) - 1) * m_internalItemsDistanceX + 20;
					pointBY = vectB[1] + m_internalBaseY + (int.Parse(strB_vect[3]) - 1) * m_internalItemsDistanceY + -20;
					cadPnt = this.m_pcadApp.Library.CreatePoint(pointAX, pointAY);
					cadPnt2 = this.m_pcadApp.Library.CreatePoint(pointBX, pointBY);
					// A line is drawn only when both ends share a floor and stair. Connections
					// between sheets are still recorded so they can be labelled with IN/OUT
					// references.
					if (strA_vect[0] == strB_vect[0] && strA_vect[1] == strB_vect[1])
					{
						this.m_doc.ModelSpace.AddLine(cadPnt, cadPnt2);
					}
					this.m_Connections.Add(new clConnection
					{
						fromFloor = strA_vect[0],
						toFloor = strB_vect[0],
						fromStair = strA_vect[1],
						toStair = strB_vect[1],
						fromSheet = sheetA,
						fromCol = strA_vect[2],
						toCol = strB_vect[2],
						fromRow = strA_vect[3],
						toRow = strB_vect[3],
						toSheet = sheetB
					});
				}
			}
		}

		/// <summary>
		/// Processes sheets in m_Sheets order. Each call searches all devices for positions on that
		/// sheet.
		/// </summary>
		private void insertAllScheetsItems()
		{
			List<clSheetInsPoint>.Enumerator enumerator = m_Sheets.GetEnumerator();
			while (enumerator.MoveNext())
			{
				clSheetInsPoint insPnt = enumerator.Current;
				this.insertScheetItems(insPnt.floorName, insPnt.stairName, insPnt.x, insPnt.y);
			}
		}

		/// <summary>
		/// Turns "P1_S2_3_2" into "P1S2-3.2" (floor and stair joined, then column and row). The
		/// reference must have at least four underscore-separated parts.
		/// </summary>
		private string formatStrRef(string originalRef)
		{
			string[] calcVector = originalRef.Split("_".ToCharArray());
			return calcVector[0] + calcVector[1] + "-" + calcVector[2] + "." + calcVector[3];
		}

		/// <summary>
		/// Scans cells 1–6 in both directions and places every device whose POSITION names this
		/// floor, stair and cell. Devices with a column or row outside 1–6 are never placed, and
		/// two devices with the same POSITION are both placed at the same point. A device with an
		/// empty BLOCK is skipped entirely, including its IN/OUT labels.
		/// </summary>
		private void insertScheetItems(string floor, string stair, double sheetX, double sheetY)
		{
			int maxitems = 6;
			int coutIN = 0;
			int coutOUT = 0;
			string attrName = "";
			string attrValue = "";
			string insertionName = "";
			double insertionNameX;
			double insertionNameY;
			Point cadInsertPoint;
			BlockInsert bl;
			string strIntestaz = clUtility.Conver_BlocchiToCAD(this.m_exeFolder + "\\blocchi\\");
			clUtility objUtility = new clUtility();
			for (int y = 1; y <= maxitems; y++)
			{
				for (int x = 1; x <= maxitems; x++)
				{
					foreach (clDEVICE dev in m_Devices)
					{
						insertionName = floor + "_" + stair + "_" + x.ToString() + "_" + y.ToString();
						if (dev.POSITION == insertionName)
						{
							insertionNameX = sheetX + m_internalBaseX + (x - 1) * m_internalItemsDistanceX;
							insertionNameY = sheetY + m_internalBaseY + (y - 1) * m_internalItemsDistanceY;
							cadInsertPoint = this.m_pcadApp.Library.CreatePoint(insertionNameX, insertionNameY);
							if (dev.BLOCK != "")
							{
								this.m_pcadApp.Library.CreatePoint(0, 0);
								this.m_pcadApp.Library.CreatePoint(0, 0);
								// The block file is the blocchi folder path plus the device's
								// BLOCK name plus ".dwg". The inserted entity is kept on the
								// device.
								bl = this.m_doc.ModelSpace.InsertBlock(cadInsertPoint, strIntestaz + dev.BLOCK + ".dwg", 1, 1, 1, 0);
								dev.ent = bl;
								objUtility.setAttributeInBlock(bl, "DESCRIZIONE1", dev.SIGLATURA);
								objUtility.setAttributeInBlock(bl, "DESCRIZIONE2", dev.SIGLATURA2);
								objUtility.setAttributeInBlock(bl, "DESCRIZIONE3", dev.SIGLATURA3);
								objUtility.setAttributeInBlock(bl, "CONTROLLER", dev.CODICE_CONTROLLORE);
								// IN and OUT counters restart at 1 for each device. Each one
								// numbers its attributes independently, as IN1, IN2, … and OUT1,
								// OUT2, ….
								coutIN = 1;
								coutOUT = 1;
								foreach (clConnection conn in m_Connections)
								{
									// Only connections between different sheets get labels.
									// Same-sheet links were already drawn as lines.
									if (conn.fromSheet != conn.toSheet)
									{
										string originalRef = conn.fromFloor + "_" + conn.fromStair + "_" + conn.fromCol + "_" + conn.fromRow;
										string originalRef2 = conn.toFloor + "_" + conn.toStair + "_" + conn.toCol + "_" + conn.toRow;
										if (dev.POSITION == originalRef2 || dev.POSITION == originalRef)
										{
											if (dev.POSITION == originalRef2)
											{
												// Whichever end lies on the lower sheet index gets
												// OUT, and the end on the higher index gets IN. Each
												// label shows the other end. For example, a link
												// from "P1_S1_2_1" on sheet 0 to "P2_S2_1_4" on
												// sheet 3 writes IN1 = "P1S1-2.1" on the second
												// device and OUT1 = "P2S2-1.4" on the first.
												if (conn.toSheet > conn.fromSheet)
												{
													attrName = "IN" + coutIN.ToString();
													coutIN = coutIN + 1;
												}
												else
												{
													attrName = "OUT" + coutOUT.ToString();
													coutOUT = coutOUT + 1;
												}
												attrValue = originalRef;
											}
											else
											{
												if (conn.toSheet > conn.fromSheet)
												{
													attrName = "OUT" + coutOUT.ToString();
													coutOUT = coutOUT + 1;
												}
												else
												{
													attrName = "IN" + coutIN.ToString();
													coutIN = coutIN + 1;
												}
												attrValue = originalRef2;
											}
											objUtility.setAttributeInBlock(bl, attrName, this.formatStrRef(attrValue));
										}
									}
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Creates one sheet per floor (row) and stair (column), in floor-major order, storing each
		/// origin in m_Sheets. Numbering starts from the value m_sheetNumber held minus one plus
		/// one, which is 1 when the constructor value is still in place. With floors {P0,P1} and
		/// stairs {A,B,C}, six sheets are numbered 1–6, and P1/C sits at (916, 1665).
		/// </summary>
		private bool ceateSchSheets()
		{
			string strPulsanti = clUtility.Conver_BlocchiToCAD(this.m_exeFolder + "\\blocchi\\");
			string strIntestaz = strPulsanti + "FG_HVACB.dwg";
			string strTav = strPulsanti + "ATT_tav_hvac.dwg";
			BlockInsert bl;
			Point insPnt;
			int colCounter = 0;
			int rowCounter = 0;
			clUtility objUtility = new clUtility();
			this.m_sheetNumber = this.m_sheetNumber - 1;
			foreach (string floor in m_Prjd.FLORS)
			{
				this.m_currentY = m_baseY - m_sheetsDistanceY * rowCounter;
				foreach (string stair in m_Prjd.STAIRS)
				{
					this.m_currentX = m_baseX + m_sheetsDistanceX * colCounter;
					this.m_Sheets.Add(new clSheetInsPoint(this.m_currentX, this.m_currentY, floor, stair));
					this.m_sheetNumber = this.m_sheetNumber + 1;
					insPnt = this.m_pcadApp.Library.CreatePoint(this.m_currentX, this.m_currentY);
					bl = this.m_doc.ModelSpace.InsertBlock(insPnt, strIntestaz, 1, 1, 1, 0);
					insPnt = this.m_pcadApp.Library.CreatePoint(this.m_currentX + -16, this.m_currentY + -305);
					// The title block goes 16 left of and 305 below the sheet origin.
					bl = this.m_doc.ModelSpace.InsertBlock(insPnt, strTav, 1, 1, 1, 0);
					// TAVOLA is the floor and stair concatenated, for example "P1C".
					// compileSheetInfos runs afterwards, so a non-empty project TAVOLA overwrites
					// it.
					objUtility.setAttributeInBlock(bl, "TAVOLA", floor + stair);
					objUtility.setAttributeInBlock(bl, "NUMFOG", this.m_sheetNumber.ToString());
					// The last floor/stair sheet has no following sheet, so it gets "--" instead
					// of a number.
					if (rowCounter == m_Prjd.FLORS.Count() - 1 && colCounter == m_Prjd.STAIRS.Count() - 1)
					{
						objUtility.setAttributeInBlock(bl, "NUMFOGSEG", "--");
					}
					else
					{
						objUtility.setAttributeInBlock(bl, "NUMFOGSEG", (this.m_sheetNumber + 1).ToString());
					}
					this.compileSheetInfos(bl);
					colCounter = colCounter + 1;
				}
				colCounter = 0;
				rowCounter = rowCounter + 1;
			}
			return true;
		}
		/// <summary>
		/// Holds one resolved connection. The from side is the NODE_B endpoint. The sheet values
		/// are indexes into m_Sheets, and column and row stay as the parsed strings.
		/// </summary>
		private class clConnection
		{
			public string fromFloor;

			public string fromStair;

			public int fromSheet;

			public string fromCol;

			public string fromRow;

			public string toFloor;

			public string toStair;

			public int toSheet;

			public string toCol;

			public string toRow;

			public clConnection()
			{
				this.fromFloor = "";
				this.fromStair = "";
				this.fromCol = "";
				this.fromRow = "";
				this.toFloor = "";
				this.toStair = "";
				this.toCol = "";
				this.toRow = "";
			}
		}

		/// <summary>
		/// Holds one device from the data file. POSITION uses the floor_stair_col_row form that
		/// insertScheetItems matches against. Every string starts as "", so missing keys compare as
		/// empty.
		/// </summary>
		private class clDEVICE
		{
			public string SIGLATURA;

			public string SIGLATURA2;

			public string SIGLATURA3;

			public string BLOCK;

			public string POSITION;

			public string CODICE_CONTROLLORE;

			/// <summary>
			/// Assigned only when the device's block is inserted, so it stays null for devices that
			/// are never placed.
			/// </summary>
			public BlockInsert ent;

			public clDEVICE()
			{
				this.SIGLATURA = "";
				this.SIGLATURA2 = "";
				this.SIGLATURA3 = "";
				this.BLOCK = "";
				this.POSITION = "";
				this.CODICE_CONTROLLORE = "";
			}
		}

		/// <summary>
		/// Holds the project header. Text fields start as "" so the compile methods can skip unset
		/// ones by comparing against "". FLORS and STAIRS start null.
		/// </summary>
		private class clPRJD
		{
			public string[] FLORS;

			public string[] STAIRS;

			public string NOME_FILE;

			public string NOME_PROGETTO;

			public string RIF_PROGETTO;

			public string CLIENTE;

			public string DATA_CREAZIONE;

			public string TENSIONE;

			public string TERRA;

			public string FREQUENZA;

			public string COMMITTENTE;

			public string COMMITTENTE2;

			public string COMMITTENTE3;

			public string COMMESSA;

			public string COMMESSA2;

			public string COMMESSA3;

			public string CLIENTE2;

			public string NOME_PROGETTO2;

			public string IMPIANTO_MONTE;

			public string IMPIANTO_MONTE2;

			public string IN_SBARRE;

			public string ICC_SBARRE;

			public string CARPENTERIA;

			public string CLASSE_ISOLAMENTO;

			public string IP;

			public string PROGETTO;

			public string ARCHIVIO;

			public string DISEGNATORE;

			public string REVISIONE;

			public string TAVOLA;

			public string INTESTAZIONE;

			public string INTESTAZIONE2;

			public string INTESTAZIONE3;

			public string INTESTAZIONE4;

			public clPRJD()
			{
				this.NOME_FILE = "";
				this.NOME_PROGETTO = "";
				this.RIF_PROGETTO = "";
				this.CLIENTE = "";
				this.DATA_CREAZIONE = "";
				this.TENSIONE = "";
				this.TERRA = "";
				this.FREQUENZA = "";
				this.COMMITTENTE = "";
				this.COMMITTENTE2 = "";
				this.COMMITTENTE3 = "";
				this.COMMESSA = "";
				this.COMMESSA2 = "";
				this.COMMESSA3 = "";
				this.CLIENTE2 = "";
				this.NOME_PROGETTO2 = "";
				this.IMPIANTO_MONTE = "";
				this.IMPIANTO_MONTE2 = "";
				this.IN_SBARRE = "";
				this.ICC_SBARRE = "";
				this.CARPENTERIA = "";
				this.CLASSE_ISOLAMENTO = "";
				this.IP = "";
				this.PROGETTO = "";
				this.ARCHIVIO = "";
				this.DISEGNATORE = "";
				this.REVISIONE = "";
				this.TAVOLA = "";
				this.INTESTAZIONE = "";
				this.INTESTAZIONE2 = "";
				this.INTESTAZIONE3 = "";
				this.INTESTAZIONE4 = "";
			}
		}

		/// <summary>
		/// Holds a sheet's origin in model space together with the floor and stair it represents.
		/// Connections and device placement look up origins through these pairs.
		/// </summary>
		private class clSheetInsPoint
		{
			public double x;

			public double y;

			public string floorName;

			public string stairName;

			public clSheetInsPoint(double x, double y, string floor, string stair)
			{
				this.x = x;
				this.y = y;
				this.floorName = floor;
				this.stairName = stair;
			}

		}
	}

}
