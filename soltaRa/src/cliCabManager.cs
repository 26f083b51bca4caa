/*
 * Builds a tree diagram drawing from a dotted text data file. The file is rewritten as XML in the
 * temp folder and per-block offsets are read from icab.ini in the base folder. A template drawing
 * is then copied to the output path and opened, and one block is inserted for each drawn XML
 * element, joined to its parent by lines. exec runs the steps in order and reports progress
 * through FormProgress. The XML document, the offset table and the open document are fields shared
 * by all steps, so loadDataFile and ceateNewDrawing must run before ceateSchSheets. Failures in
 * creating or saving the drawing are shown in a message box and recorded in m_errorResult instead
 * of being thrown, so callers read errorResult() after exec.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;
using SeldeVia;
using System.Linq;
using System.Windows.Forms;

namespace soltaRa
{
    public class cliCabManager
    {
        /// <summary>
        /// Filled by loadDataFile; its centrostella element is the root of the tree that
        /// ceateSchSheets draws.
        /// </summary>
        private XmlDocument m_dataXml = new XmlDocument();
        private clPRJD m_Prjd = new clPRJD();
        private int m_sheetNumber;
        private string m_exeFolder;
        private string m_outDrawing;
        private string m_inDataFile;
        private string m_templateDrawing;
        private bool m_insertLogo;
        private SeldeVia.Application m_pcadApp;
        /// <summary>
        /// Null until ceateNewDrawing opens the copied template; every drawing step writes into it.
        /// </summary>
        private SeldeVia.Document m_doc;
        private clPdf m_objPdf;
        /// <summary>
        /// Set to true when ceateNewDrawing or saveDrawing catches an exception.
        /// </summary>
        private bool m_errorResult;
        /// <summary>
        /// Keyed by the six lower-case block names that loadBlocksData reads; looking up any other
        /// element name throws KeyNotFoundException.
        /// </summary>
        private Dictionary<string, blockData> m_blocksData = new Dictionary<string, blockData>();

        /// <summary>
        /// dispX and dispY are the steps ceateSchSheets adds to insertion points to place the next
        /// block across or down. dispoutX and dispoutY, applied by GetOutPoint, give the point
        /// where lines leave the block.
        /// </summary>
        private class blockData
        {
            public blockData(double w, double h, double dx, double dy, double dox, double doy)
            {
                width = w;
                height = h;
                dispX = dx;
                dispY = dy;
                dispoutX = dox;
                dispoutY = doy;
            }
            public double width, height, dispX, dispY, dispoutX, dispoutY;
        }

        private class clPRJD
        {
            public string NOME_FILE = "";
        }

        [DllImport("kernel32", CharSet = CharSet.Unicode)]
        static private extern int GetPrivateProfileString(string Section,
            string Key, string Default,
            StringBuilder RetVal, int Size,
            string FilePath);

        /// <summary>
        /// Arguments go in file, key, section order. A missing key yields "", and the 255-character
        /// buffer returns at most 254 characters, so longer values come back cut short.
        /// </summary>
        private string ReadIniValue(string fileName,string Key, string Section)
        {
            StringBuilder temp = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", temp, 255, fileName);
            return temp.ToString();
        }
        /// <summary>
        /// arr needs at least three elements; all three become the point's coordinates.
        /// </summary>
        private Point CVArrToPoint(double[] arr)
        {
            return m_pcadApp.Library.CreatePoint(arr[0], arr[1], arr[2]);
        }

        /// <summary>
        /// Adds the block's out offsets to the insertion point and keeps Z. With dispoutX 10,
        /// dispoutY -5 and arr (40,-20,0), the result is (50,-25,0).
        /// </summary>
        private double[] GetOutPoint(string blkName, double[] arr)
        {
            double doutX, doutY;
            doutX = m_blocksData[blkName].dispoutX;
            doutY = m_blocksData[blkName].dispoutY;
            double[] pout = { arr[0] + doutX, arr[1] + doutY, arr[2] };
            return pout;
        }


        /// <summary>
        /// Only stores paths and objects. Nothing is read, copied or opened until exec runs.
        /// </summary>
        public cliCabManager(SeldeVia.Application cadapp, clPdf objPdf, string basePath, string iniCab, string outDwg, bool insLogo)
        {
            m_pcadApp = cadapp;
            m_exeFolder = basePath;
            m_outDrawing = outDwg;
            m_inDataFile = iniCab;
            m_objPdf = objPdf;
            m_templateDrawing = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\Blocchi\\" + "icabTemplate.dwg");
            m_sheetNumber = 1;
            m_insertLogo = insLogo;
        }

        /// <summary>
        /// Any exception from the delete is swallowed, and the result is true either way.
        /// </summary>
        private bool deleteDataFile()
        {
            try
            {
                File.Delete(m_inDataFile);
            }
            catch { }
            return true;
        }

        /// <summary>
        /// Every block needs all six keys. Commas are turned into dots and parsed with the invariant
        /// culture, so "12,5" and "12.5" both read as 12.5; an empty or missing value throws
        /// FormatException.
        /// </summary>
        private void loadBlocksData(string filename)
        {
            // The XML element names produced by convertDataFileToXML are lower-cased so they match
            // these keys, which are also the block file name suffixes.
            string[] blocks = {"centrostella","fo_media","cu_media_rack","cu_media_centrostella","rack","workspace"};
            // Clearing first keeps a second load from throwing on duplicate keys in Add.
            m_blocksData.Clear();
            double w, h, dx, dy, dox, doy;
            foreach (string blk in blocks){
                w = double.Parse(ReadIniValue(filename, "width", blk).Replace(',', '.'), CultureInfo.InvariantCulture);
                h = double.Parse(ReadIniValue(filename, "height", blk).Replace(',', '.'), CultureInfo.InvariantCulture);
                dx = double.Parse(ReadIniValue(filename, "dispx", blk).Replace(',', '.'), CultureInfo.InvariantCulture);
                dy = double.Parse(ReadIniValue(filename, "dispy", blk).Replace(',', '.'), CultureInfo.InvariantCulture);
                dox = double.Parse(ReadIniValue(filename, "dispoutx", blk).Replace(',', '.'), CultureInfo.InvariantCulture);
                doy = double.Parse(ReadIniValue(filename, "dispouty", blk).Replace(',', '.'), CultureInfo.InvariantCulture);
                m_blocksData.Add(blk, new blockData(w,h,dx,dy,dox,doy));
            }
        }

        /// <summary>
        /// Turns dotted lines into XML tags and key=value lines into attributes of the most
        /// recently opened tag. The input ".RACK Main", "TIPO=A&amp;B", ".END RACK" becomes
        /// &lt;rack  description="Main" then TIPO="A&amp;amp;B" then &gt;&lt;/rack and finally
        /// &gt;.
        /// </summary>
        private void convertDataFileToXML(string destXml)
        {
            string str, strOut;
            int pos, pos_end;
            string blkName;
            string content;
            int lineNum = 0;
            StreamReader sr = new StreamReader(m_inDataFile, Encoding.UTF8);
            StreamWriter fs = new StreamWriter(destXml, false, Encoding.UTF8);
            fs.WriteLine("<?xml version=\"1.0\" encoding=\"UTF - 8\"?>");
            while (sr.Peek() >= 0)
            {
                strOut = "";
                str = sr.ReadLine();
                // Only leading blanks are trimmed, so trailing spaces stay part of descriptions
                // and values.
                str = str.TrimStart();
                if (str.Length > 0 && str.Substring(0, 1) == ".")
                {
                    // Renaming turns the element into workspace, which matches a block key,
                    // because '+' cannot appear in an XML element name.
                    str = str.Replace("WORKSPACE+GENERIC_USER", "WORKSPACE");
                    strOut = "<";
                    // Any line containing ".END " closes a tag. The name runs from index 5, just
                    // past ".END ", up to the next space or the end of the line.
                    if (str.Contains(".END "))
                    {
                        pos = str.IndexOf(' ');
                        pos_end = str.IndexOf(' ', pos + 1);
                        if (pos_end > -1)
                        {
                            content = str.Substring(pos_end + 1);
                        }
                        else
                        {
                            pos_end = str.Length;
                            content = "";
                        }
                        strOut += "/";
                        blkName = str.Substring(5, pos_end - 5).ToLower();
                        strOut += blkName;
                    }
                    else
                    {
                        // With ".RACK Main", pos is 5, so Substring(1,5) gives "rack " and keeps
                        // the trailing space, which sits harmlessly before the attribute.
                        pos = str.IndexOf(' ');
                        if (pos > -1)
                        {
                            content = str.Substring(pos + 1);
                        }
                        else
                        {
                            pos = str.Length;
                            content = "";
                        }
                        // With no description text, pos becomes Length-1 so Substring(1,pos) takes
                        // everything after the dot. For example, ".RACK" gives "rack".
                        if (content == "") pos = str.Length-1;
                        strOut += str.Substring(1, pos).ToLower() + " description=\"" + System.Security.SecurityElement.Escape(content) + "\"";
                    }
                    // Each tag is written without its closing '>' so attribute lines can follow
                    // it. The next dot line supplies the '>', except on the first input line,
                    // where nothing is open yet.
                    if (lineNum > 0) strOut = ">" + strOut;
                }
                else
                {
                    // Only the value is escaped; the key and '=' are copied as they are. Lines
                    // with neither a leading dot nor '=' are written as blank lines.
                    pos = str.IndexOf('=');
                    if (pos > -1)
                    {
                        string s1 = str.Substring(0, pos + 1);
                        string s2 = str.Substring(pos + 1);
                        strOut = s1 + "\"" + System.Security.SecurityElement.Escape(s2) + "\"";
                    }
                }
                fs.WriteLine(strOut);
                lineNum++;
            }
            // Closes the last tag written, since no later dot line will.
            fs.WriteLine(">");
            sr.Close();
            fs.Close();
        }

        /// <summary>
        /// Exceptions from conversion, XML parsing or number parsing propagate to exec; otherwise
        /// the result is true.
        /// </summary>
        private bool loadDataFile()
        {
            string filename;
            string tmpDir = Path.GetTempPath();
            string outxml = Path.Combine(tmpDir, "CadConverterICab.xml");
            m_Prjd.NOME_FILE = Path.GetFileName(m_outDrawing);
            convertDataFileToXML(outxml);
            StreamReader sr2 = new StreamReader(outxml, System.Text.Encoding.UTF8);
            // A null resolver stops Load from fetching external DTDs or entities.
            m_dataXml.XmlResolver = null;
            m_dataXml.Load(sr2);
            sr2.Close();
            filename = m_exeFolder + "\\" + "icab.ini";
            loadBlocksData(filename);
            return true;
        }

        private bool ceateNewDrawing()
        {
            clUtility objUtility = new clUtility();
            try
            {
                // The copy overwrites any existing output file, and the drawing is then opened
                // from that copy.
                File.Copy(m_templateDrawing, m_outDrawing, true);
                m_doc = m_pcadApp.Documents.Open(m_outDrawing);
                objUtility.saveDocumentType(m_pcadApp, SheetManagerType.iCab);
            }
            catch (Exception e)
            {
                MessageBox.Show("CreateNewDrawing : " + e.Message);
                m_errorResult = true;
            }
            return true;
        }

        /// <summary>
        /// dwgVersion is cast straight to FileVersions, and the document is saved over
        /// m_outDrawing.
        /// </summary>
        private bool saveDrawing(int dwgVersion)
        {
            try
            {
                m_doc.SaveAs(m_outDrawing, (FileVersions)dwgVersion);
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
                m_errorResult = true;
            }
            return true;
        }

        private bool ceateIntroSheets()
        {
            return true;
        }

        /// <summary>
        /// Points that differ on only one axis get a single straight line. Otherwise the link is an
        /// L shape: along Y at the first point's X, then across at the second point's Y. From (0,0)
        /// to (20,-10), it draws (0,0)-(0,-10) and then (0,-10)-(20,-10).
        /// </summary>
        private void createConnection(double[] pt1, double[] pt2)
        {
            // Identical points draw nothing. This happens for the first level-2 child, which sits
            // at the origin with the root.
            if (pt1[0]==pt2[0] && pt1[1]==pt2[1]) return;
            if (pt1[0] == pt2[0] || pt1[1] == pt2[1])
            {
                m_doc.ModelSpace.AddLine(CVArrToPoint(new double[] { pt1[0], pt1[1], 0 }), CVArrToPoint(new double[] { pt2[0], pt2[1], 0 }));
            }
            if ((pt1[0] != pt2[0]) && (pt1[1] != pt2[1]))
            {
                m_doc.ModelSpace.AddLine(CVArrToPoint(new double[] { pt1[0], pt1[1], 0 }), CVArrToPoint(new double[] { pt1[0], pt2[1], 0 }));
                m_doc.ModelSpace.AddLine(CVArrToPoint(new double[] { pt1[0], pt2[1], 0 }), CVArrToPoint(new double[] { pt2[0], pt2[1], 0 }));
            }
        }

        /// <summary>
        /// Copies named XML attributes into block attribute tags, with the mapping chosen by block
        /// name. A missing XML attribute makes the indexer return null, so .Value throws
        /// NullReferenceException. An unlisted block name sets nothing.
        /// </summary>
        private void CompileAttributes(BlockInsert blk,string blkName, XmlNode dataItem, clUtility objUtil)
        {
            switch (blkName)
            {
                case "centrostella":
                    objUtil.setAttributeInBlock(blk, "DESC1", dataItem.Attributes["DESCRIZIONE1"].Value);
                    objUtil.setAttributeInBlock(blk, "DESC2", dataItem.Attributes["DESCRIZIONE2"].Value);
                    objUtil.setAttributeInBlock(blk, "DESC3", dataItem.Attributes["DESCRIZIONE3"].Value);
                    objUtil.setAttributeInBlock(blk, "DIST", dataItem.Attributes["ALTEZZA_UNITA_RACK"].Value);
                    objUtil.setAttributeInBlock(blk, "TYPE", dataItem.Attributes["TIPOLOGIA_RACK"].Value);
                    objUtil.setAttributeInBlock(blk, "HLP", dataItem.Attributes["DIMENSIONI_RACK"].Value);
                    break;
                case "fo_media":
                    objUtil.setAttributeInBlock(blk, "CAT", dataItem.Attributes["DIAMETRO_FIBRA"].Value);
                    objUtil.setAttributeInBlock(blk, "CLASS", dataItem.Attributes["EUROCLASS_CPR"].Value);
                    objUtil.setAttributeInBlock(blk, "TYPE", dataItem.Attributes["TIPOLOGIA_POSA"].Value);
                    objUtil.setAttributeInBlock(blk, "DIST", dataItem.Attributes["LUNGHEZZA_TOTALE_FIBRA"].Value);
                    objUtil.setAttributeInBlock(blk, "NF", dataItem.Attributes["NUMERO_CONNESSIONI"].Value);
                    break;
                case "cu_media_rack":
                case "cu_media_centrostella":
                    objUtil.setAttributeInBlock(blk, "CAT", dataItem.Attributes["CATEGORIA_IMPIANTO"].Value);
                    objUtil.setAttributeInBlock(blk, "CLASS", dataItem.Attributes["EUROCLASS_CPR"].Value);
                    objUtil.setAttributeInBlock(blk, "TYPE", dataItem.Attributes["SCHERMATO"].Value);
                    objUtil.setAttributeInBlock(blk, "DIST", dataItem.Attributes["LUNGHEZZA_TOTALE_CAVO"].Value);
                    objUtil.setAttributeInBlock(blk, "NF", dataItem.Attributes["TIPO_CAVO"].Value);
                    break;
                case "rack":
                    objUtil.setAttributeInBlock(blk, "DESC1", dataItem.Attributes["DESCRIZIONE1"].Value);
                    objUtil.setAttributeInBlock(blk, "DESC2", dataItem.Attributes["DESCRIZIONE2"].Value);
                    objUtil.setAttributeInBlock(blk, "DESC3", dataItem.Attributes["DESCRIZIONE3"].Value);
                    objUtil.setAttributeInBlock(blk, "DIST", dataItem.Attributes["ALTEZZA_UNITA_RACK"].Value);
                    objUtil.setAttributeInBlock(blk, "TYPE", dataItem.Attributes["TIPOLOGIA_RACK"].Value);
                    objUtil.setAttributeInBlock(blk, "HLP", dataItem.Attributes["DIMENSIONI_RACK"].Value);
                    break;
                case "workspace":
                    objUtil.setAttributeInBlock(blk, "N1", dataItem.Attributes["NUMERO_POSTAZIONI"].Value);
                    objUtil.setAttributeInBlock(blk, "N2", dataItem.Attributes["NUMERO_PRESE_RJ45"].Value);
                    objUtil.setAttributeInBlock(blk, "N3", dataItem.Attributes["NUMERO_DISPOSITIVI"].Value);
                    break;
            }
        }

        /// <summary>
        /// Lays out up to seven element levels. Level-2 children go in a row at y 0, and each
        /// descendant is placed below its parent by adding the dispY of the block being placed.
        /// Level-5 siblings run to the right using dispX, and maxOffset records the farthest X
        /// reached, which positions the next level-2 column.
        /// </summary>
        private bool ceateSchSheets()
        {
            clUtility objUtil = new clUtility();
            double[] ptInsert = new double[3];
            string xmlDir = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\");
            string fname = "";
            string blkName = "";
            string childBlock = "";
            string sGrandson = "";
            BlockInsert blkRef;
            double[] ptAttach1 = new double[3];
            double[] ptAttach2 = new double[3];
            double[] ptAttach3 = new double[3];
            double[] ptAttach4 = new double[3];
            double[] ptOut3 = new double[3];
            double[] ptAttach5 = new double[3];
            double[] ptAttach6 = new double[3];
            double maxOffset=0, currentStickOff=0;

            // The root element must be named centrostella; otherwise node1Lev is null and the loop
            // below throws.
            XmlNode node1Lev = m_dataXml["centrostella"];
            blkName = "centrostella";
            fname = xmlDir + "icab" + blkName + ".dwg";
            blkRef = m_doc.ModelSpace.InsertBlock(CVArrToPoint(ptInsert), fname, 1, 1, 1);
            CompileAttributes(blkRef, blkName, node1Lev, objUtil);

            foreach (XmlNode nfiglio2 in node1Lev.ChildNodes)
            {
                fname = xmlDir + "iCab" + nfiglio2.Name + ".dwg";
                blkRef = m_doc.ModelSpace.InsertBlock(CVArrToPoint(ptAttach1), fname, 1, 1, 1);
                createConnection(ptInsert, ptAttach1);
                CompileAttributes(blkRef, nfiglio2.Name, nfiglio2, objUtil);
                // The horizontal step uses centrostella's dispX, and the vertical step uses the
                // child's own dispY. With dispX 50 and the child's dispY -30 at (0,0), its first
                // level-3 block goes at (50,-30).
                ptAttach2[0] = ptAttach1[0] + m_blocksData["centrostella"].dispX; // offset orizzontale
                ptAttach2[1] = ptAttach1[1] + m_blocksData[nfiglio2.Name].dispY; // offset verticale
                foreach (XmlNode nfiglio3 in nfiglio2.ChildNodes)
                {
                    sGrandson = "";
                    blkName = nfiglio3.Name;
                    fname = xmlDir + "iCab" + blkName + ".dwg";
                    blkRef = m_doc.ModelSpace.InsertBlock(CVArrToPoint(ptAttach2), fname, 1, 1, 1);
                    createConnection(GetOutPoint(nfiglio2.Name, ptAttach1), ptAttach2);
                    CompileAttributes(blkRef, blkName, nfiglio3, objUtil);
                    ptAttach3[0] = ptAttach2[0];
                    // ptAttach3 restarts from ptAttach2 for each level-3 node, moved down by that
                    // node's dispY.
                    ptAttach3[1] = ptAttach2[1] + m_blocksData[blkName].dispY;
                    foreach (XmlNode nfiglio4 in nfiglio3.ChildNodes)
                    {
                        childBlock = nfiglio4.Name;
                        fname = xmlDir + "iCab" + childBlock + ".dwg";
                        blkRef = m_doc.ModelSpace.InsertBlock(CVArrToPoint(ptAttach3), fname, 1, 1, 1);
                        // Keeps this block's insertion point for its out-point lines, because
                        // ptAttach3 may move inside the loop below.
                        ptAttach4[0] = ptAttach3[0];
                        ptAttach4[1] = ptAttach3[1];
                        createConnection(GetOutPoint(blkName, ptAttach2), ptAttach3);
                        CompileAttributes(blkRef, childBlock, nfiglio4, objUtil);
                        ptAttach5[0] = ptAttach3[0];
                        ptAttach5[1] = ptAttach3[1] + m_blocksData[childBlock].dispY;
                        // iPipe is the 1-based position among nfiglio4's children, so the last
                        // child can push ptAttach3 down for the next level-4 sibling.
                        int iPipe = 1;
                        foreach (XmlNode nfiglio5 in nfiglio4.ChildNodes)
                        {
                            sGrandson = nfiglio5.Name;
                            fname = xmlDir + "iCab" + sGrandson + ".dwg";
                            blkRef = m_doc.ModelSpace.InsertBlock(CVArrToPoint(ptAttach5),fname, 1, 1, 1);
                            createConnection(GetOutPoint(childBlock,ptAttach4), ptAttach5);
                            CompileAttributes(blkRef, sGrandson, nfiglio5, objUtil);
                            currentStickOff = ptAttach5[1];
                            // A Y of 0 here means no level-7 block was placed for this level-5
                            // node.
                            ptOut3[1] = 0;
                            // Only the first child and that child's first child are drawn; later
                            // siblings at these depths are ignored.
                            if (nfiglio5.ChildNodes.Count > 0)
                            {
                                fname = xmlDir + "iCab" + nfiglio5.FirstChild.Name + ".dwg";
                                ptAttach6[0] = ptAttach5[0];
                                ptAttach6[1] = ptAttach5[1] + m_blocksData[nfiglio5.FirstChild.Name].dispY;
                                blkRef = m_doc.ModelSpace.InsertBlock(CVArrToPoint(ptAttach6), fname, 1, 1, 1);
                                createConnection(GetOutPoint(sGrandson, ptAttach5), ptAttach6);
                                CompileAttributes(blkRef, nfiglio5.FirstChild.Name, nfiglio5.FirstChild, objUtil);

                                if (nfiglio5.FirstChild.FirstChild != null)
                                {
                                    fname = xmlDir + "iCab" + nfiglio5.FirstChild.FirstChild.Name + ".dwg";
                                    ptOut3[0] = ptAttach6[0];
                                    ptOut3[1] = ptAttach6[1] + m_blocksData[nfiglio5.FirstChild.FirstChild.Name].dispY;
                                    blkRef = m_doc.ModelSpace.InsertBlock(CVArrToPoint(ptOut3), fname, 1, 1, 1);
                                    createConnection(GetOutPoint(nfiglio5.FirstChild.Name, ptAttach6), ptOut3);
                                    CompileAttributes(blkRef, nfiglio5.FirstChild.FirstChild.Name, nfiglio5.FirstChild.FirstChild, objUtil);
                                }
                            }
                            // The next level-5 sibling goes to the right by this block's dispX.
                            ptAttach5[0] = ptAttach5[0] + m_blocksData[sGrandson].dispX;
                            if (maxOffset < ptAttach5[0]) maxOffset = ptAttach5[0];
                            // After the last sibling, ptAttach3 drops below the lowest block drawn
                            // under it. If the level-7 block sits at y -80 with dispY -20, the
                            // next level-4 block goes at y -100.
                            if (iPipe < (nfiglio4.ChildNodes.Count)) ptAttach5[1] = currentStickOff;
                            else
                            { if ((iPipe == nfiglio4.ChildNodes.Count) && (ptOut3[1] != 0)) ptAttach3[1] = ptOut3[1] + m_blocksData[nfiglio5.FirstChild.FirstChild.Name].dispY;
                              else ptAttach3[1] = ptAttach5[1] + m_blocksData[sGrandson].dispY;
                            }
                            iPipe++;
                        }
                        // A level-4 node with no children moves the next level-4 sibling right by
                        // its own dispX instead of down.
                        if (nfiglio4.ChildNodes.Count == 0) ptAttach3[0] = ptAttach5[0] + m_blocksData[childBlock].dispX;
                    }
                    // childBlock is never reset, so it names the last level-4 block seen anywhere.
                    // Only when no level-4 block has appeared yet does the level-3 dispY apply.
                    if (childBlock != "") ptAttach2[1] = ptAttach3[1] + m_blocksData[childBlock].dispY;
                    else  ptAttach2[1] = ptAttach3[1] + m_blocksData[blkName].dispY;
                }
                // sGrandson is cleared at the start of each level-3 node, so it is non-empty only
                // if level-5 blocks were drawn since then. Otherwise the gap is widened by rack's
                // dispX.
                if (sGrandson != "") ptAttach1[0] = maxOffset;
                else ptAttach1[0] = maxOffset + m_blocksData["rack"].dispX;
            }
            m_doc.ActiveViewport.ZoomExtents();
            return true;
        }

        /// <summary>
        /// Inserts the logo block at the title-block point moved by (-5,-292), only when logo
        /// insertion was requested and the block file exists.
        /// </summary>
        private void InsertLogo(Point ptTitleBlock)
        {
            string blockName = clUtility.Conver_BlocchiToCAD(m_exeFolder + "\\blocchi\\__LOGO_PERS__.dwg");
            if (m_insertLogo && File.Exists(blockName))
            {
                Point ptLogo = m_pcadApp.Library.CreatePoint(ptTitleBlock.x - 5, ptTitleBlock.y - 292);
                m_doc.ModelSpace.InsertBlock(ptLogo, blockName, 1, 1, 1);
            }
        }
        public bool errorResult()
        {
            return m_errorResult;
        }

        public int getLastValidSheetNum()
        {
            return m_sheetNumber;
        }

        /// <summary>
        /// Returns true whenever it finishes. A drawing-creation failure stops after step 2 with no
        /// save, while exceptions from loadDataFile leave the data file in place.
        /// </summary>
        public bool exec(FormProgress fp, int dwgVersion, int language)
        {
            clUtility objUtil = new clUtility();
            fp.setProgress(1);
            fp.setLabel(objUtil.GetResourceString("DataLoad"));
            loadDataFile();
            fp.setProgress(2);
            fp.setLabel(objUtil.GetResourceString("MakeNewDrawing"));
            ceateNewDrawing();
            if (m_errorResult) { deleteDataFile(); return true; }
            fp.setProgress(3);
            fp.setLabel(objUtil.GetResourceString("MakeIntro"));
            ceateIntroSheets();
            fp.setProgress(4);
            fp.setLabel(objUtil.GetResourceString("MakeScheme"));
            ceateSchSheets();
            fp.setLabel(objUtil.GetResourceString("Saving"));
            fp.setProgress(5);
            // The language is applied before saving so the saved file carries it.
            clUtility.setLanguage(m_doc, language);
            fp.setProgress(6);
            saveDrawing(dwgVersion);
            fp.setProgress(7);
            deleteDataFile();
            return true;
        }
    }
}
