using System;

using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    /// <summary>
    /// A layout of a document, by name ("Model"), as Document.Layouts returns it.
    /// </summary>
    public class DocumentLayout
    {
        private Database m_Database;
        private string m_Name;

        internal DocumentLayout(Database db, string Name)
        {
            m_Database = db;
            m_Name = Name;
        }

        /// <summary>
        /// Later plots show the window between the two corners, which may come in any order.
        /// </summary>
        public void SetWindowToPlot(Point Point1, Point Point2)
        {
            using (Transaction Tx = m_Database.TransactionManager.StartTransaction())
            {
                using (DBDictionary acLayouts = (DBDictionary)Tx.GetObject(m_Database.LayoutDictionaryId, OpenMode.ForRead))
                {
                    using (Layout acLayout = (Layout)Tx.GetObject(acLayouts.GetAt(m_Name), OpenMode.ForWrite))
                    {
                        Extents2d Window = new Extents2d(Math.Min(Point1.x, Point2.x), Math.Min(Point1.y, Point2.y), Math.Max(Point1.x, Point2.x), Math.Max(Point1.y, Point2.y));
                        PlotSettingsValidator.Current.SetPlotWindowArea(acLayout, Window);
                        PlotSettingsValidator.Current.SetPlotType(acLayout, PlotType.Window);
                    }
                }
                Tx.Commit();
            }
        }
    }
}
