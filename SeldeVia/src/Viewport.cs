/*
 * Zooms the current viewport to the drawing extents by opening its viewport table record for write
 * and applying ZoomExtents through the AbstractViewportData wrapper, without an explicit
 * transaction.
 */
using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    public class Viewport
    {
        private odaOBJ objCAD = odaOBJ.Instance;

        public void ZoomExtents()
        {
            using (ViewportTableRecord vtr = (ViewportTableRecord)objCAD.Database.CurrentViewportTableRecordId.GetObject(OpenMode.ForWrite))
            {
                AbstractViewportData avd = new AbstractViewportData(vtr);
                avd.ZoomExtents();
            }
        }

    }
}
