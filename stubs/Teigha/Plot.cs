// Stand-in for the Teigha drawing SDK (see Database.cs): layouts and their plot settings, the
// paper drawer hook, and zooming a viewport record to the drawing's extents.
using System;
using Teigha.Geometry;
using Teigha.GraphicsInterface;
using Teigha.Runtime;

namespace Teigha.DatabaseServices
{
    public enum PlotType
    {
        Extents,
        Window
    }

    public class PlotSettings : DBObject
    {
        public PlotType PlotType { get; internal set; } = PlotType.Extents;
        public Extents2d PlotWindowArea { get; internal set; }
        public string CurrentStyleSheet { get; internal set; } = "";
    }

    public class Layout : PlotSettings
    {
        public string LayoutName { get; set; } = "";
        public ObjectId BlockTableRecordId { get; set; }
    }

    public class PlotSettingsValidator
    {
        public static PlotSettingsValidator Current { get; } = new PlotSettingsValidator();

        public void SetPlotWindowArea(PlotSettings settings, Extents2d window) => settings.PlotWindowArea = window;

        public void SetPlotType(PlotSettings settings, PlotType type) => settings.PlotType = type;

        /// <summary>The stand-in knows one plot style table: Monochrome.ctb plots every colour black.</summary>
        public void SetCurrentStyleSheet(PlotSettings settings, string styleSheet) => settings.CurrentStyleSheet = styleSheet ?? "";
    }

    /// <summary>Draws a layout's paper, border and margins; the stand-in's PDF output draws none.</summary>
    public abstract class LayoutPaperPE : RXObject
    {
        public virtual bool DrawPaper(Layout layout, WorldDraw worldDraw, Point3dCollection points) => false;
        public virtual bool DrawBorder(Layout layout, WorldDraw worldDraw, Point3dCollection points) => false;
        public virtual bool DrawMargins(Layout layout, WorldDraw worldDraw, Point3dCollection points) => false;
    }

    public class AbstractViewportData : RXObject
    {
        private readonly ViewportTableRecord m_Record;

        public AbstractViewportData(ViewportTableRecord record) { m_Record = record; }

        /// <summary>Centres the view on model space and sizes it to hold all of it.</summary>
        public void ZoomExtents()
        {
            Database db = m_Record.Database;
            db.UpdateExt(true);
            m_Record.CenterPoint = new Point2d((db.Extmin.X + db.Extmax.X) / 2, (db.Extmin.Y + db.Extmax.Y) / 2);
            m_Record.Width = Math.Max(db.Extmax.X - db.Extmin.X, 1e-6);
            m_Record.Height = Math.Max(db.Extmax.Y - db.Extmin.Y, 1e-6);
        }
    }
}
