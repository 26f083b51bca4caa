/*
 * Holds a mutable 3D coordinate in public x, y and z fields; the default constructor gives the
 * origin.
 */
using Teigha.Runtime;
using Teigha.DatabaseServices;
using Teigha.Geometry;
using Teigha.Colors;
using Teigha.GraphicsInterface;

namespace SeldeVia
{
    public class Point
    {
        public double x;
        public double y;
        public double z;

        public Point()
        {
            x = 0;
            y = 0;
            z = 0;
        }
        public Point(double X1, double Y1, double Z1)
        {
            x = X1;
            y = Y1;
            z = Z1;
        }
    }
}
