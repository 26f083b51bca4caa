using System.IO;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;
using Teigha.Export_Import;

namespace SeldeVia
{
    /// <summary>
    /// One open drawing. ModelSpace, Layers, SelectionSets, ActiveViewport and Blocks work on the
    /// active document's database (odaOBJ.Instance.Database); the other members on this document's.
    /// </summary>
    public class Document
    {
        /// <summary>
        /// The drawing file version for each FileVersions value, in the same order.
        /// </summary>
        private static readonly DwgVersion[] DwgVersions =
        {
            DwgVersion.AC1002, DwgVersion.AC1003, DwgVersion.AC1004, DwgVersion.AC1006, DwgVersion.AC1009,
            DwgVersion.AC1012, DwgVersion.AC1014, DwgVersion.AC1015, DwgVersion.AC1800, DwgVersion.AC1021,
            DwgVersion.AC1024, DwgVersion.AC1027, DwgVersion.AC1032
        };

        private Documents m_Documents;
        private Database m_Database;
        private string m_FileName;

        internal Document(Documents documents, Database db, string FileName)
        {
            m_Documents = documents;
            m_Database = db;
            m_FileName = FileName;
        }

        internal Database Database
        {
            get { return m_Database; }
        }

        public ModelSpace ModelSpace
        {
            get { return new ModelSpace(); }
        }

        public Layers Layers
        {
            get { return new Layers(); }
        }

        public SelectionSets SelectionSets
        {
            get { return new SelectionSets(); }
        }

        public Library Library
        {
            get { return new Library(); }
        }

        public Viewport ActiveViewport
        {
            get { return new Viewport(); }
        }

        public Blocks Blocks
        {
            get { return new Blocks(); }
        }

        /// <summary>
        /// The current layer, which new lines go on.
        /// </summary>
        public Layer ActiveLayer
        {
            get
            {
                string Name;
                using (Transaction Tx = m_Database.TransactionManager.StartTransaction())
                {
                    using (LayerTableRecord acLyrTblRec = (LayerTableRecord)Tx.GetObject(m_Database.Clayer, OpenMode.ForRead))
                    {
                        Name = acLyrTblRec.Name;
                    }
                    Tx.Abort();
                }
                return new Layer(Name);
            }
            set
            {
                m_Database.Clayer = value.ObjectId;
            }
        }

        public DocumentLayout Layouts(string Name)
        {
            return new DocumentLayout(m_Database, Name);
        }

        /// <summary>
        /// Saves under a new name, which later saves by Close(true) keep.
        /// </summary>
        public void SaveAs(string FileName, FileVersions Version = FileVersions.vicVersionR2018)
        {
            m_Database.SaveAs(FileName, DwgVersions[(int)Version]);
            m_FileName = FileName;
        }

        /// <summary>
        /// Saving keeps the version the drawing was read in.
        /// </summary>
        public void Close(bool SaveChanges)
        {
            if (SaveChanges)
            {
                m_Database.SaveAs(m_FileName, m_Database.OriginalFileVersion);
            }
            m_Documents.Remove(this);
            m_Database.Dispose();
        }

        /// <summary>
        /// No screen is drawn, so regenerating brings the drawing's stored extents up to date.
        /// </summary>
        public void Regen()
        {
            m_Database.UpdateExt(true);
        }

        /// <summary>
        /// Erases every block definition and layer that nothing uses, over and over, since erasing
        /// a block can leave the blocks and layers it used unused in turn.
        /// </summary>
        public void PurgeAll()
        {
            int Purged;

            do
            {
                using (Transaction Tx = m_Database.TransactionManager.StartTransaction())
                {
                    ObjectIdCollection Ids = new ObjectIdCollection();
                    using (BlockTable acBlkTbl = (BlockTable)Tx.GetObject(m_Database.BlockTableId, OpenMode.ForRead))
                    {
                        foreach (ObjectId Id in acBlkTbl)
                            Ids.Add(Id);
                    }
                    using (LayerTable acLyrTbl = (LayerTable)Tx.GetObject(m_Database.LayerTableId, OpenMode.ForRead))
                    {
                        foreach (ObjectId Id in acLyrTbl)
                            Ids.Add(Id);
                    }

                    // Purge leaves only the ids that nothing uses.
                    m_Database.Purge(Ids);
                    foreach (ObjectId Id in Ids)
                    {
                        Tx.GetObject(Id, OpenMode.ForWrite).Erase();
                    }
                    Purged = Ids.Count;
                    Tx.Commit();
                }
            }
            while (Purged > 0);
        }

        /// <summary>
        /// System variables such as USERI5 or INSUNITS; an integer variable comes back as an int.
        /// </summary>
        public object GetVariable(string Name)
        {
            return m_Database.GetSystemVariable(Name);
        }

        public void SetVariable(string Name, object Value)
        {
            m_Database.SetSystemVariable(Name, Value);
        }

        /// <summary>
        /// Plots the Model layout (its plot window, once SetWindowToPlot has set one) to a PDF file.
        /// PlotStyle "Monochrome.ctb" plots in black; "" keeps the drawing's colors.
        /// </summary>
        public void ExportPDF(string FileName, string PlotStyle)
        {
            using (Transaction Tx = m_Database.TransactionManager.StartTransaction())
            {
                using (DBDictionary acLayouts = (DBDictionary)Tx.GetObject(m_Database.LayoutDictionaryId, OpenMode.ForRead))
                {
                    using (Layout acLayout = (Layout)Tx.GetObject(acLayouts.GetAt("Model"), OpenMode.ForWrite))
                    {
                        PlotSettingsValidator.Current.SetCurrentStyleSheet(acLayout, PlotStyle);
                    }
                }
                Tx.Commit();
            }

            using (FileStream Fs = new FileStream(FileName, FileMode.Create))
            {
                PdfExportParams Params = new PdfExportParams();
                Params.Database = m_Database;
                Params.OutputStream = Fs;
                Params.Layouts.Add("Model");
                Export_Import.ExportPDF(Params);
            }
        }
    }
}
