// Stand-in for the Teigha drawing SDK (see Database.cs): the geometry types SeldeVia uses.
using System;
using System.Collections.Generic;

namespace Teigha.Geometry
{
    /// <summary>
    /// Plain value types with exact arithmetic: Point3d equality compares coordinates with no
    /// tolerance, and Matrix3d stores an affine 3x4 transform whose null array stands for identity,
    /// so default(Matrix3d) acts as the identity here.
    /// </summary>
    public struct Point2d
    {
        public Point2d(double x, double y) { X = x; Y = y; }
        public double X { get; }
        public double Y { get; }
    }

    public struct Vector3d
    {
        public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
        public static Vector3d operator /(Vector3d v, double d) => new Vector3d(v.X / d, v.Y / d, v.Z / d);
    }

    public struct Scale3d
    {
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
    }

    public struct Point3d : IEquatable<Point3d>
    {
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public static Point3d Origin => new Point3d(0, 0, 0);
        public Point3d TransformBy(Matrix3d m) => m.Apply(this);
        public static Vector3d operator -(Point3d a, Point3d b) => new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Point3d operator +(Point3d p, Vector3d v) => new Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z);
        public static Point3d operator -(Point3d p, Vector3d v) => new Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z);
        public static bool operator ==(Point3d a, Point3d b) => a.Equals(b);
        public static bool operator !=(Point3d a, Point3d b) => !a.Equals(b);
        public bool Equals(Point3d o) => X == o.X && Y == o.Y && Z == o.Z;
        public override bool Equals(object o) => o is Point3d p && Equals(p);
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() * 31 ^ Z.GetHashCode() * 17;
    }

    /// <summary>An affine transform: a 3x3 linear part (rows r0..r2) and a translation t.</summary>
    public struct Matrix3d
    {
        private readonly double[] m; // 12 values, row by row: a b c tx / d e f ty / g h i tz; null is identity

        private Matrix3d(double[] values) { m = values; }

        public static Matrix3d Identity => new Matrix3d(null);

        public static Matrix3d Displacement(Vector3d v) =>
            new Matrix3d(new double[] { 1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z });

        /// <summary>Scales along the axes, then turns by angle (radians) around Z, both about the origin.</summary>
        internal static Matrix3d ScalingAndRotation(Scale3d s, double angle) =>
            new Matrix3d(new double[] { Math.Cos(angle) * s.X, -Math.Sin(angle) * s.Y, 0, 0, Math.Sin(angle) * s.X, Math.Cos(angle) * s.Y, 0, 0, 0, 0, s.Z, 0 });

        private double At(int i) => m != null ? m[i] : (i == 0 || i == 5 || i == 10 ? 1 : 0);

        internal Point3d Apply(Point3d p) => new Point3d(
            At(0) * p.X + At(1) * p.Y + At(2) * p.Z + At(3),
            At(4) * p.X + At(5) * p.Y + At(6) * p.Z + At(7),
            At(8) * p.X + At(9) * p.Y + At(10) * p.Z + At(11));

        /// <summary>a * b applies b first, then a.</summary>
        public static Matrix3d operator *(Matrix3d a, Matrix3d b)
        {
            double[] r = new double[12];
            for (int row = 0; row < 3; row++)
                for (int col = 0; col < 4; col++)
                    r[row * 4 + col] = a.At(row * 4) * b.At(col) + a.At(row * 4 + 1) * b.At(4 + col)
                        + a.At(row * 4 + 2) * b.At(8 + col) + (col == 3 ? a.At(row * 4 + 3) : 0);
            return new Matrix3d(r);
        }
    }

    public class Point3dCollection : List<Point3d>
    {
    }

    public struct Extents2d
    {
        public Extents2d(Point2d min, Point2d max) { MinPoint = min; MaxPoint = max; }
        public Extents2d(double minX, double minY, double maxX, double maxY) : this(new Point2d(minX, minY), new Point2d(maxX, maxY)) { }
        public Point2d MinPoint { get; }
        public Point2d MaxPoint { get; }
    }

    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }

        /// <summary>
        /// Widens the box in place, so calling it on a copy, such as an Extents3d read from a
        /// property, leaves the original unchanged.
        /// </summary>
        public void AddPoint(Point3d p)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }

        public void AddExtents(Extents3d e)
        {
            AddPoint(e.MinPoint);
            AddPoint(e.MaxPoint);
        }
    }
}
