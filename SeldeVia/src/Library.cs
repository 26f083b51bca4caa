/*
 * Acts as a factory for Point values: the no-argument form gives the origin, and the two-argument
 * form puts the point at Z = 0.
 */
using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;


namespace SeldeVia
{
    public class Library
    {
        public Point CreatePoint()
        {
            return new Point();
        }

        public Point CreatePoint(double X1, double Y1)
        {
            return new Point(X1, Y1, 0);
        }

        public Point CreatePoint(double X1, double Y1, double Z1)
        {
            return new Point(X1, Y1, Z1);
        }
    }
}
