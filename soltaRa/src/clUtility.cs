/*
 * Shared helpers for the converter: localized strings from one static resource manager created on
 * first use, file and process helpers, and operations on CAD drawings. convertDwgToPDF ties them
 * together. It opens each drawing in its own CAD instance, prepares layers and sheets, and plots
 * into a clPdf. That clPdf either merges each drawing on its own or keeps the pages for one later
 * merge. Because rm is static, every instance shares it. Methods that use rm without creating it
 * need an earlier resource call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;

using SeldeVia;

namespace soltaRa
{
    /// <summary>
    /// Drawing kinds. saveDocumentType stores one as its integer in the drawing's USERI5 variable,
    /// and getDocumentType reads it back.
    /// </summary>
    public enum SheetManagerType
    {
        Null = 0,
        Elb = 1,
        Elu = 2,
        Mtb = 3,
        Mtu = 4,
        Ups = 5,
        Soc = 6,
        Roo = 7,
        Bt = 8,
        Mt = 9,
        Mod = 10,
        Mi = 11,
        Knx = 12,
        Hvac = 13,
        Hvacb = 14,
        EluN = 15,
        EluU = 16,
        MtAlt = 17,
        BtAlt = 18,
        ModAlt = 19,
        MiAlt = 20,
        iCab = 21,
        Hvacs = 22,
        Suta = 23,
        Sct = 24
    }


    /// <summary>
    /// Callback passed through convertDwgToPDF to the sheet plotter. It receives the CAD
    /// application and two points.
    /// </summary>
    public delegate void CALLBACKSETWINPLOT(SeldeVia.Application icadApp, SeldeVia.Point p1, SeldeVia.Point p2);

    public class clUtility
    {
        /// <summary>
        /// Created on first use by the resource methods that check it for null, and shared by all
        /// instances.
        /// </summary>
        static clResourcesManager rm;
        /// <summary>
        /// Switch for AddLogLine. While it is false, nothing is written.
        /// </summary>
        static public bool activatedLogging;

        static public bool IsWritableFile(string fileName)
        {
            bool ret = true;

            try
            {
                // File.OpenWrite creates a missing file, so a name that does not exist in a
                // writable folder returns true and leaves an empty file behind.
                File.OpenWrite(fileName).Close();
            }
            catch
            {
                ret = false;
            }

            return ret;
        }

        public string GetPDFFileName(string folder, string filename)
        {
            string ret = "";

            SaveFileDialog t = new SaveFileDialog();

            t.CheckPathExists = true;
            t.CheckFileExists = false;
            t.DefaultExt = "pdf";
            t.CreatePrompt = false;
            t.OverwritePrompt = true;
            t.FileName = filename;
            t.Filter = "PDF files (*.pdf)|*.pdf";
            t.InitialDirectory = folder;

            // Returns an empty string when the user cancels. The dialog asks before overwriting an
            // existing file.
            if (t.ShowDialog() == DialogResult.OK)
                ret = t.FileName;

            return ret;
        }
        public string GetXlsxPath()
        {
            // Uses rm without creating it, so a resource method must have run first.
            return rm.GetXlsxPath();
        }
        public Dictionary<string, string> GetResourceStrings()
        {
            Dictionary<string, string> ret = new Dictionary<string, string>();

            // Returns an empty dictionary until the manager has been created.
            if (rm != null)
                ret = rm.GetXlsxStrings();

            return ret;
        }
        public string GetResourceString(string resName)
        {
            if (rm == null)
                rm = new clResourcesManager(System.Reflection.Assembly.GetEntryAssembly().Location);

            return rm.GetResourceString(resName, false);
        }

        public string GetResourceString(string resName, params string[] parms)
        {
            if (rm == null)
                rm = new clResourcesManager(System.Reflection.Assembly.GetEntryAssembly().Location);

            return rm.GetResourceString(resName, parms);
        }

        public string GetResourceCurrentLanguage()
        {
            if (rm == null)
                rm = new clResourcesManager(System.Reflection.Assembly.GetEntryAssembly().Location);

            return rm.CurrentLanguage;
        }

        public int GetResourceCurrentSoftwareType()
        {
            if (rm == null)
                rm = new clResourcesManager(System.Reflection.Assembly.GetEntryAssembly().Location);

            return rm.GetCurrentSoftwareType();
        }

        public List<string> GetDwgLanguageLayers()
        {
            if (rm == null)
                rm = new clResourcesManager(System.Reflection.Assembly.GetEntryAssembly().Location);

            return rm.GetDwgLanguageLayers();
        }

        public List<string> GetDwgLanguages()
        {
            if (rm == null)
                rm = new clResourcesManager(System.Reflection.Assembly.GetEntryAssembly().Location);

            return rm.GetDwgLanguages();
        }

        static public string Conver_BlocchiToCAD(string originalPath)
        {
            // Lower-cases the whole path and drops a bin or cad folder before blocchi. Example:
            // C:\App\Bin\Blocchi\X.dwg becomes c:\app\blocchi\x.dwg.
            return originalPath.ToLower().Replace("\\bin\\blocchi\\", "\\blocchi\\").ToLower().Replace("\\cad\\blocchi\\", "\\blocchi\\");
        }

        static public void AddLogLine(string text, bool reset = false)
        {
            if (activatedLogging)
            {
                // The export folder must already exist, because File.Open creates the file but not
                // its folder.
                string fileName = Path.GetTempPath() + "export\\calvelix.log";
                FileMode fmode;

                if (reset)
                    fmode = FileMode.Create;
                else
                    fmode = FileMode.Append;

                FileStream fs = System.IO.File.Open(fileName, fmode);
                // GetBytes writes no byte order mark, and each line ends with CRLF.
                byte[] bytes = new UTF8Encoding(true).GetBytes(text + "\r\n");
                fs.Write(bytes, 0, bytes.Length);
                fs.Close();
            }
        }


        public bool RunAndWait(string exeFile, string arguments, string options)
        {
            // Returns false when the program is missing or fails to start. Otherwise it returns
            // true once the program exits, whatever its exit code, and blocks the calling thread
            // until then.
            if (!File.Exists(exeFile))
                return false;

            ProcessStartInfo startInfo = new ProcessStartInfo(exeFile);
            startInfo.Arguments = arguments;

            // The comparison is case-sensitive, so only the exact string HIDE hides the window.
            if (string.Compare(options, "HIDE", false) == 0)
                startInfo.WindowStyle = ProcessWindowStyle.Hidden;

            try
            {
                Process l_Process = Process.Start(startInfo);
                l_Process.WaitForExit();
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        public SeldeVia.SelectionSet getBlocks(SeldeVia.Application objApp)
        {
            int[] aType = new int[2];
            object[] aValues = new object[2];
            SeldeVia.SelectionSet objSS = objApp.ActiveDocument.SelectionSets.Add("ElettraCADAllBlocks");

            // set the filter
            aType[0] = 0;  //group 
            aValues[0] = "INSERT";  //DXF code group to filter
            aType[1] = 66;  //group 
            aValues[1] = 1;  //DXF code group to filter

            //Select objects in the drawing using the filter
            objSS.Select(SeldeVia.SelectionSetType.vicSelectionSetAll, null, null, aType, aValues);

            return objSS;
        }

        public void SetCrossPointerLayers(SeldeVia.Application objApp, bool pointDisabled)
        {
            // Nothing changes when the layer is absent. Thawing alone would leave a switched-off
            // layer invisible, so the layer is also turned on.
            Layer layer = objApp.ActiveDocument.Layers.Item("CARTIGLIO_MIRINO");
            if (layer.IsValid())
            {
                if (pointDisabled)
                    layer.Freeze = true;
                else
                {
                    layer.Freeze = false;    // Thaw layer.
                    layer.LayerOn = true;
                }
            }
        }

        public void removeEntityOnFreeze(SeldeVia.Document doc)
        {
            Entity entity;
            int i;
            List<Entity> l = new List<Entity>();

            // Entities are collected first and deleted afterwards, because deleting while walking
            // the 1-based index would shift later items and skip some.
            for (i = 1; i <= doc.ModelSpace.Count; i++)
            {
                entity = doc.ModelSpace.Item(i);
                if (doc.Layers.Item(entity.Layer).Freeze)
                    l.Add(entity);
            }
            foreach (Entity e in l)
                e.Delete();
        }


        /// <summary>
        /// parent owns the progress window. dwgsList is processed in order, and an empty list does
        /// nothing. With onlyOnePDF set, the pages of all drawings stay in objPdf's temporary
        /// folder for the caller to merge. Otherwise each drawing becomes outputFolder\name.pdf.
        /// </summary>
        public void convertDwgToPDF(IWin32Window parent, clPdf objPdf, string searchFolder, string outputFolder,
                bool onlyOnePDF, bool colorPDF, bool dwgCrossPointer, CALLBACKSETWINPLOT fx, List<string> dwgsList, clDataFileList dfl, int dwgLanguage)
        {
            SeldeVia.Application app;
            bool keepModelSpace = false;
            bool keepInkscapeFile = true;
            string pdfOut;

            FormProgress progress = new FormProgress();

            int np = 1;
            clUtility u = new clUtility();

            if (dwgsList.Count > 0)
            {
                progress.setProgressMax(dwgsList.Count);
                progress.setText(u.GetResourceString("RunConversion"));

                progress.Show(parent);


                np = 1;
                foreach (string s in dwgsList)
                {
                    // Each drawing gets a fresh CAD instance. It is closed without saving and quit
                    // after the file, even when processing failed.
                    app = new SeldeVia.Application();
                    // Example: C:\dwg\A01.dwg with outputFolder D:\out gives D:\out\A01.pdf.
                    pdfOut = outputFolder + "\\" + Path.GetFileNameWithoutExtension(s) + ".pdf";

                    progress.setLabel(s);
                    // np runs from 1 up to the list count, the maximum set above.
                    progress.setProgress(np);
                    progress.Refresh();
                    np++;

                    try
                    {
                        // The order matters. Sheets are built from the opened drawing's blocks
                        // that carry attributes. Then the cross pointer and language layers are
                        // set and frozen entities are removed. Only then are the sheets plotted
                        // into objPdf.
                        app.Documents.Open(s);
                        SeldeVia.SelectionSet blocks = getBlocks(app);
                        clSheetsManager objSheetsManager = new clSheetsManager(app, blocks, getDocumentType(app), keepModelSpace, keepInkscapeFile, 0);
                        if (onlyOnePDF)
                            objSheetsManager.checkDeletedSheetsForDirectPDF(dfl, s);
                        SetCrossPointerLayers(app, dwgCrossPointer);
                        if (getDocumentType(app) != SheetManagerType.EluU)
                            objSheetsManager.checkDeletedSheets();
                        setLanguage(app.ActiveDocument, dwgLanguage);
                        removeEntityOnFreeze(app.ActiveDocument);
                        // colorPDF is passed negated.
                        objSheetsManager.plotSheets_Callback(objPdf, !colorPDF, fx);
                    }
                    catch (Exception e)
                    {
                        // An error in one drawing is reported, and the loop goes on with the next
                        // file.
                        MessageBox.Show(u.GetResourceString("ErrorInFile", new string[] { s }) + ".'\n\n"
                            + e.Message + "\n\n" + u.GetResourceString("WarningDWGSingle"), u.GetResourceString("ErrorCV"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    app.Documents.CloseAll(false);
                    app.Quit();

                    // Merges this drawing on its own, then empties the temporary folder so the
                    // next drawing starts a new set of pages. createPDF writes nothing if no page
                    // name was handed out.
                    if ((!onlyOnePDF))
                    {
                        objPdf.createPDF(pdfOut);
                        objPdf.emptyTemporaryFolder();
                    }
                }
                progress.Close();
            }
        }

        public void saveDocumentType(SeldeVia.Application app, SheetManagerType type)
        {
            // Stored as an integer in USERI5 inside the drawing, so the type is saved with the
            // file.
            app.ActiveDocument.SetVariable("USERI5", Convert.ToInt32(type));
        }

        public SheetManagerType getDocumentType(SeldeVia.Application app)
        {
            // The cast does not check the range, so an integer outside SheetManagerType comes back
            // as an unnamed value.
            return (SheetManagerType)app.ActiveDocument.GetVariable("USERI5");
        }

        public int getAlriTixMajorVersion(string path)
        {
            // Ignores path and returns 5.
            return 5;
        }

        public List<string> getFullELUList(List<string> origianlList, string folder)
        {
            // Ignores its arguments and returns a new empty list.
            return new List<string>();
        }

        public bool killRelatedFiles(string originalFileName)
        {
            int n = 1;
            int NMax = 100;
            bool ret = false;
            string currentFileName = originalFileName;

            n = 0;
            // Deletes originalFileName, then originalFileName1 up to originalFileName100.
            // File.Delete does not throw for a missing file, so the loop stops early only when a
            // deletion fails. The return value is always false.
            while (n <= NMax)
            {
                if (n > 0)
                    currentFileName = originalFileName + n.ToString();

                try
                {
                    File.Delete(currentFileName);
                }
                catch { break; }

                n++;
            }

            return ret;
        }

        public void setAttributeInBlock(BlockInsert blk, string Name, string Value)
        {
            if (blk.HasAttributes)
            {
                Attributes att = blk.GetAttributes();
                if (att.Count > 0)
                {
                    for (int i = 1; i < (att.Count + 1); i++)
                    {
                        if (att.Items(i).TagString == Name)
                        {
                            att.Items(i).TextString = Value;
                            att.Items(i).Update();
                            break;
                        }
                    }
                }
            }
        }

        public string getAttributeValueInBlock(BlockInsert blk, string Name)
        {
            string ret = "";

            if (blk.HasAttributes)
            {
                Attributes att = blk.GetAttributes();
                if (att.Count > 0)
                {
                    for (int i = 1; i < (att.Count + 1); i++)
                    {
                        if (att.Items(i).TagString.ToUpper() == Name.ToUpper())
                        {
                            ret = att.Items(i).TextString;
                            break;
                        }
                    }
                }
            }

            return ret;
        }

        public bool sanitizeFileName(string pathName, string originalFileName)
        {
            // Pads a single-digit number inside _[Q...] to two digits. Example: pathName C:\out\
            // and Plan_[Q3].pdf give nStart 4, nEnd 8 and num "3", so the file becomes
            // Plan_[Q03].pdf.
            string marker = "_[Q";
            string num;
            string end = "]";
            string numOut = "";
            string sanitizedName = "";
            int nStart, nEnd;
            bool ret = false;

            // pathName is joined to the name directly, so it must end with a path separator.
            if (File.Exists(pathName + originalFileName))
            {
                // The marker search ignores case, so _[q also matches. The closing bracket is
                // searched for after the marker.
                nStart = originalFileName.ToUpper().IndexOf(marker);
                if (nStart > -1)
                {
                    nEnd = originalFileName.IndexOf(end, nStart + 1);
                    if (nEnd > -1)
                    {
                        // extract number
                        num = originalFileName.Substring(nStart + 3, nEnd - (nStart + 3));
                        // Numbers with two or more digits are left alone, and the method returns
                        // false.
                        if (num.Length == 1)
                        {
                            numOut = "0" + num;

                            sanitizedName = originalFileName.Substring(0, nStart + 3) + numOut + originalFileName.Substring(nEnd);
                            // An existing file with the padded name is replaced. If it cannot be
                            // deleted, File.Move throws.
                            if (File.Exists(pathName + sanitizedName))
                            {
                                try { File.Delete(pathName + sanitizedName); }
                                catch { }
                            }

                            File.Move(pathName + originalFileName, pathName + sanitizedName);

                            ret = true;
                        }
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Static, and uses rm without creating it, so a resource call must have run first. The
        /// layer at the position given by language is thawed and turned on, and every other listed
        /// layer is frozen.
        /// </summary>
        public static void setLanguage(SeldeVia.Document objDoc, int language)
        {
            SeldeVia.Layer objLay;

            int n = 0;
            foreach (string s in rm.GetDwgLanguageLayers())
            {
                objLay = objDoc.Layers.Item(s);
                if (objLay.IsValid())
                {
                    if (n == language)
                    {
                        objLay.Freeze = false;    // Thaw layer.
                        objLay.LayerOn = true;
                    }
                    else
                        objLay.Freeze = true;
                }
                // The counter moves on even for layers missing from the drawing, so language is a
                // position in the full list. An index past its end freezes every listed layer.
                n++;
            }
        }

    }
}
