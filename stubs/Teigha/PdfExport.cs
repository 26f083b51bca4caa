// Stand-in for the Teigha drawing SDK (see Database.cs): PDF output. Each layout named is written
// as one A4 landscape page holding its plot window (the drawing's extents unless the plot type is
// Window), scaled to fit and centred. Only texts are drawn: texts and visible attribute values
// whose insertion point lies in the window and whose layer is on and thawed, in Helvetica, in
// their layer's colour, or black under the Monochrome.ctb plot style.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Teigha.DatabaseServices;
using Teigha.Geometry;

namespace Teigha.Export_Import
{
    /// <summary>
    /// Builds the whole PDF as one string, with one content stream per named layout, then encodes
    /// it with code page 28591 (ISO-8859-1) so that each character becomes one byte. The xref
    /// offsets taken from StringBuilder lengths are byte offsets only because of this one-byte
    /// encoding, which is also why text characters above 255 are written as '?'.
    /// </summary>
    public class PdfExportParams
    {
        public Database Database { get; set; }
        public Stream OutputStream { get; set; }

        /// <summary>Layout names, one page each; none means the Model layout.</summary>
        public StringCollection Layouts { get; } = new StringCollection();
    }

    public static class Export_Import
    {
        private const double PageWidth = 842, PageHeight = 595, Margin = 20;
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static void ExportPDF(PdfExportParams parameters)
        {
            Database db = parameters.Database;
            DBDictionary layouts = (DBDictionary)db.LayoutDictionaryId.Target;
            List<string> names = parameters.Layouts.Count > 0 ? parameters.Layouts.Cast<string>().ToList() : new List<string> { "Model" };
            List<string> pages = names.Select(n => Page(db, (Layout)layouts.GetAt(n).Target)).ToList();
            byte[] pdf = Encoding.GetEncoding(28591).GetBytes(Pdf(pages));
            parameters.OutputStream.Write(pdf, 0, pdf.Length);
        }

        private static string Page(Database db, Layout layout)
        {
            Extents3d area;
            if (layout.PlotType == PlotType.Window)
                area = new Extents3d(new Point3d(layout.PlotWindowArea.MinPoint.X, layout.PlotWindowArea.MinPoint.Y, 0),
                    new Point3d(layout.PlotWindowArea.MaxPoint.X, layout.PlotWindowArea.MaxPoint.Y, 0));
            else
                area = db.ModelExtents() ?? new Extents3d(Point3d.Origin, Point3d.Origin);
            // The 1e-9 floor keeps an empty or single-point area from dividing by zero. Example:
            // an area 100 wide and 50 high gives scale = min(802/100, 555/50) = 8.02, left = (842
            // - 802)/2 = 20 and bottom = (595 - 401)/2 = 97.
            double width = Math.Max(area.MaxPoint.X - area.MinPoint.X, 1e-9), height = Math.Max(area.MaxPoint.Y - area.MinPoint.Y, 1e-9);
            double scale = Math.Min((PageWidth - 2 * Margin) / width, (PageHeight - 2 * Margin) / height);
            double left = (PageWidth - width * scale) / 2, bottom = (PageHeight - height * scale) / 2;
            bool monochrome = string.Equals(layout.CurrentStyleSheet, "Monochrome.ctb", StringComparison.OrdinalIgnoreCase);

            StringBuilder content = new StringBuilder();
            foreach (var (text, position, size, layer) in Texts(db, (BlockTableRecord)layout.BlockTableRecordId.Target, Matrix3d.Identity))
            {
                if (position.X < area.MinPoint.X || position.X > area.MaxPoint.X || position.Y < area.MinPoint.Y || position.Y > area.MaxPoint.Y)
                    continue;
                string rgb = monochrome || layer == null ? "0 0 0" : layer.Color.PdfRgb;
                content.AppendFormat(Inv, "BT /F1 {0:0.###} Tf {1} rg {2:0.###} {3:0.###} Td ({4}) Tj ET\n", size * scale, rgb,
                    left + (position.X - area.MinPoint.X) * scale, bottom + (position.Y - area.MinPoint.Y) * scale,
                    new string(text.Select(c => c > 255 ? '?' : c).ToArray()).Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)"));
            }
            return content.ToString();
        }

        /// <summary>The texts shown by a space, blocks opened up, with their layer.</summary>
        private static IEnumerable<(string, Point3d, double, LayerTableRecord)> Texts(Database db, BlockTableRecord space, Matrix3d transform)
        {
            foreach (Entity e in space.Entities)
            {
                LayerTableRecord layer = (LayerTableRecord)db.Layers.Find(e.Layer);
                if (layer != null && (layer.IsFrozen || layer.IsOff))
                    continue;
                if (e is BlockReference reference)
                {
                    foreach (var text in Texts(db, reference.Definition, transform * reference.BlockTransform))
                        yield return text;
                    foreach (AttributeReference a in reference.AttributeCollection.Items.Where(a => !a.Invisible))
                    {
                        LayerTableRecord attributeLayer = (LayerTableRecord)db.Layers.Find(a.Layer);
                        if (attributeLayer == null || !(attributeLayer.IsFrozen || attributeLayer.IsOff))
                            yield return (a.TextString, a.Position.TransformBy(transform), a.Height, attributeLayer);
                    }
                }
                else if (e is DBText t && !(e is AttributeDefinition))
                    yield return (t.TextString, t.Position.TransformBy(transform), t.Height, layer);
            }
        }

        private static string Pdf(List<string> pages)
        {
            StringBuilder sb = new StringBuilder("%PDF-1.4\n");
            List<int> offsets = new List<int>();
            void Add(string body)
            {
                offsets.Add(sb.Length);
                sb.Append(offsets.Count).Append(" 0 obj\n").Append(body).Append("\nendobj\n");
            }
            // 1 catalog, 2 page tree, 3 font, then each page and its content stream.
            Add("<< /Type /Catalog /Pages 2 0 R >>");
            Add("<< /Type /Pages /Count " + pages.Count + " /Kids [" + string.Join(" ", pages.Select((p, i) => (4 + 2 * i) + " 0 R")) + "] >>");
            Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            for (int i = 0; i < pages.Count; i++)
            {
                Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + PageWidth + " " + PageHeight + "] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (5 + 2 * i) + " 0 R >>");
                Add("<< /Length " + pages[i].Length + " >>\nstream\n" + pages[i] + "\nendstream");
            }
            int xref = sb.Length;
            sb.Append("xref\n0 ").Append(offsets.Count + 1).Append("\n0000000000 65535 f \n");
            foreach (int offset in offsets)
                sb.Append(offset.ToString("D10", Inv)).Append(" 00000 n \n");
            sb.Append("trailer\n<< /Size ").Append(offsets.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            return sb.ToString();
        }
    }
}
