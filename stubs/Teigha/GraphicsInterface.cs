// Stand-in for the Teigha drawing SDK (see Database.cs): the drawing callbacks that a paper
// drawer (LayoutPaperPE) is handed. The stand-in renders no screen, so it never calls one.
using System;
using Teigha.Geometry;

namespace Teigha.GraphicsInterface
{
    public abstract class WorldDraw
    {
        public abstract WorldGeometry Geometry { get; }
    }

    public abstract class WorldGeometry
    {
        public abstract bool Polygon(Point3dCollection points);
        public abstract bool Polyline(Polyline polyline);
    }

    public class Polyline
    {
        public Polyline(Point3dCollection points, Vector3d normal, IntPtr baseSubEntMarker)
        {
            Points = points;
        }

        public Point3dCollection Points { get; set; }
    }
}
