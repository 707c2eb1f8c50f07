// Stand-in for devDept.Geometry (Eyeshot): points, vectors, 4x4 transformations, planes, segments and index
// primitives with real arithmetic, and the unit conversion factors.
using System;

namespace devDept.Geometry
{
    public enum linearUnitsType { Millimeters, Centimeters, Meters, Kilometers, Inches, Feet, Miles, Microinches, Mils, Yards, Unitless }

    public static class Utility
    {
        static double ToMeters(linearUnitsType u)
        {
            switch (u)
            {
                case linearUnitsType.Millimeters: return 0.001;
                case linearUnitsType.Centimeters: return 0.01;
                case linearUnitsType.Kilometers: return 1000.0;
                case linearUnitsType.Inches: return 0.0254;
                case linearUnitsType.Feet: return 0.3048;
                case linearUnitsType.Miles: return 1609.344;
                case linearUnitsType.Microinches: return 0.0254e-6;
                case linearUnitsType.Mils: return 0.0254e-3;
                case linearUnitsType.Yards: return 0.9144;
                default: return 1.0;
            }
        }

        /// <summary>The factor that turns a length in <paramref name="from"/> units into <paramref name="to"/> units.</summary>
        public static double GetLinearUnitsConversionFactor(linearUnitsType from, linearUnitsType to)
        {
            return ToMeters(from) / ToMeters(to);
        }
    }

    public class Point2D : ICloneable
    {
        public double X, Y;
        public Point2D() { }
        public Point2D(double x, double y) { X = x; Y = y; }
        public virtual object Clone() { return new Point2D(X, Y); }
    }

    public class Point3D : ICloneable
    {
        public double X, Y, Z;
        public Point3D() { }
        public Point3D(double x, double y, double z = 0) { X = x; Y = y; Z = z; }

        public virtual object Clone() { return new Point3D(X, Y, Z); }

        public void TransformBy(Transformation t)
        {
            double[] r = t.Apply(X, Y, Z, 1);
            X = r[0]; Y = r[1]; Z = r[2];
        }

        public double DistanceTo(Point3D p)
        {
            double dx = X - p.X, dy = Y - p.Y, dz = Z - p.Z;
            return Math.Sqrt(dx * dx + dy * dy + dz * dz);
        }

        public static Point3D operator +(Point3D p, Vector3D v) { return new Point3D(p.X + v.X, p.Y + v.Y, p.Z + v.Z); }
        public static Vector3D operator -(Point3D a, Point3D b) { return new Vector3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z); }
        public override string ToString() { return X + ", " + Y + ", " + Z; }
    }

    public class Vector3D : Point3D
    {
        public Vector3D() { }
        public Vector3D(double x, double y, double z) : base(x, y, z) { }

        public static Vector3D AxisX { get { return new Vector3D(1, 0, 0); } }
        public static Vector3D AxisY { get { return new Vector3D(0, 1, 0); } }
        public static Vector3D AxisZ { get { return new Vector3D(0, 0, 1); } }

        public double Length { get { return Math.Sqrt(X * X + Y * Y + Z * Z); } }

        public void Normalize()
        {
            double l = Length;
            if (l > 0) { X /= l; Y /= l; Z /= l; }
        }

        public override object Clone() { return new Vector3D(X, Y, Z); }

        public static Vector3D Cross(Vector3D a, Vector3D b)
        {
            return new Vector3D(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        }

        public static double Dot(Point3D a, Point3D b) { return a.X * b.X + a.Y * b.Y + a.Z * b.Z; }

        public static Vector3D operator *(Vector3D v, double d) { return new Vector3D(v.X * d, v.Y * d, v.Z * d); }
        public static Vector3D operator *(double d, Vector3D v) { return v * d; }
    }

    /// <summary>A 4x4 matrix acting on column vectors.</summary>
    public class Transformation : ICloneable
    {
        readonly double[,] m = new double[4, 4];

        public Transformation() { Identity(); }

        public double this[int row, int col]
        {
            get { return m[row, col]; }
            set { m[row, col] = value; }
        }

        public void Identity()
        {
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                    m[i, j] = i == j ? 1 : 0;
        }

        public virtual object Clone()
        {
            var t = new Transformation();
            Array.Copy(m, t.m, 16);
            return t;
        }

        internal double[] Apply(double x, double y, double z, double w)
        {
            var r = new double[4];
            for (int i = 0; i < 4; i++)
                r[i] = m[i, 0] * x + m[i, 1] * y + m[i, 2] * z + m[i, 3] * w;
            if (w != 0 && r[3] != 0 && r[3] != 1)
                for (int i = 0; i < 3; i++) r[i] /= r[3];
            return r;
        }

        public void Translation(double dx, double dy, double dz)
        {
            Identity();
            m[0, 3] = dx; m[1, 3] = dy; m[2, 3] = dz;
        }

        public void Scaling(double s)
        {
            Identity();
            m[0, 0] = m[1, 1] = m[2, 2] = s;
        }

        /// <summary>Rotation by <paramref name="angle"/> (radians) about an axis through the origin.</summary>
        public void Rotation(double angle, Vector3D axis)
        {
            var a = (Vector3D)axis.Clone();
            a.Normalize();
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            Identity();
            m[0, 0] = t * a.X * a.X + c; m[0, 1] = t * a.X * a.Y - s * a.Z; m[0, 2] = t * a.X * a.Z + s * a.Y;
            m[1, 0] = t * a.X * a.Y + s * a.Z; m[1, 1] = t * a.Y * a.Y + c; m[1, 2] = t * a.Y * a.Z - s * a.X;
            m[2, 0] = t * a.X * a.Z - s * a.Y; m[2, 1] = t * a.Y * a.Z + s * a.X; m[2, 2] = t * a.Z * a.Z + c;
        }

        /// <summary>Inverts the matrix in place (Gauss-Jordan); a singular matrix throws.</summary>
        public void Invert()
        {
            var a = (double[,])m.Clone();
            var inv = new Transformation().m;
            for (int col = 0; col < 4; col++)
            {
                int pivot = col;
                for (int r = col + 1; r < 4; r++)
                    if (Math.Abs(a[r, col]) > Math.Abs(a[pivot, col])) pivot = r;
                if (Math.Abs(a[pivot, col]) < 1e-15)
                    throw new InvalidOperationException("The transformation cannot be inverted.");
                for (int k = 0; k < 4; k++)
                {
                    double x = a[col, k]; a[col, k] = a[pivot, k]; a[pivot, k] = x;
                    x = inv[col, k]; inv[col, k] = inv[pivot, k]; inv[pivot, k] = x;
                }
                double p = a[col, col];
                for (int k = 0; k < 4; k++) { a[col, k] /= p; inv[col, k] /= p; }
                for (int r = 0; r < 4; r++)
                {
                    if (r == col) continue;
                    double f = a[r, col];
                    for (int k = 0; k < 4; k++) { a[r, k] -= f * a[col, k]; inv[r, k] -= f * inv[col, k]; }
                }
            }
            Array.Copy(inv, m, 16);
        }

        public static Transformation operator *(Transformation a, Transformation b)
        {
            var r = new Transformation();
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                {
                    double s = 0;
                    for (int k = 0; k < 4; k++) s += a.m[i, k] * b.m[k, j];
                    r.m[i, j] = s;
                }
            return r;
        }
    }

    /// <summary>A plane: origin and unit axes (X, Y, normal Z).</summary>
    public class Plane : ICloneable
    {
        public Point3D Origin;
        public Vector3D AxisX, AxisY, AxisZ;

        public Plane(Point3D origin, Vector3D axisX, Vector3D axisY)
        {
            Origin = (Point3D)origin.Clone();
            AxisX = (Vector3D)axisX.Clone(); AxisX.Normalize();
            AxisZ = Vector3D.Cross(axisX, axisY); AxisZ.Normalize();
            AxisY = Vector3D.Cross(AxisZ, AxisX);
        }

        /// <summary>The plane through three points.</summary>
        public Plane(Point3D p1, Point3D p2, Point3D p3)
            : this(p1, p2 - p1, p3 - p1)
        {
        }

        /// <summary>The plane through the origin with the given normal.</summary>
        public Plane(Vector3D normal)
        {
            Origin = new Point3D();
            AxisZ = (Vector3D)normal.Clone(); AxisZ.Normalize();
            Vector3D other = Math.Abs(AxisZ.Z) < 0.9 ? Vector3D.AxisZ : Vector3D.AxisX;
            AxisX = Vector3D.Cross(other, AxisZ); AxisX.Normalize();
            AxisY = Vector3D.Cross(AxisZ, AxisX);
        }

        public static Plane XY { get { return new Plane(new Point3D(), Vector3D.AxisX, Vector3D.AxisY); } }

        public Vector3D Normal { get { return AxisZ; } }

        public object Clone() { return new Plane(Origin, AxisX, AxisY); }

        /// <summary>Signed distance of a point from the plane.</summary>
        public double DistanceTo(Point3D p)
        {
            return Vector3D.Dot(p - Origin, AxisZ);
        }

        public Point3D PointAt(Point2D p)
        {
            return Origin + AxisX * p.X + AxisY * p.Y;
        }

        public void TransformBy(Transformation t)
        {
            Point3D o = (Point3D)Origin.Clone();
            Point3D x = Origin + AxisX, y = Origin + AxisY;
            o.TransformBy(t); x.TransformBy(t); y.TransformBy(t);
            var p = new Plane(o, x - o, y - o);
            Origin = p.Origin; AxisX = p.AxisX; AxisY = p.AxisY; AxisZ = p.AxisZ;
        }
    }

    public class Segment3D
    {
        public Point3D P0, P1;

        public Segment3D(Point3D p0, Point3D p1) { P0 = p0; P1 = p1; }

        public Segment3D(double x0, double y0, double z0, double x1, double y1, double z1)
            : this(new Point3D(x0, y0, z0), new Point3D(x1, y1, z1))
        {
        }

        /// <summary>The closest points of two segments (of their lines with <paramref name="extendEnds"/>); false when
        /// they are parallel.</summary>
        public static bool Intersection(Segment3D a, Segment3D b, bool extendEnds, out Point3D pa, out Point3D pb)
        {
            pa = pb = null;
            Vector3D u = a.P1 - a.P0, v = b.P1 - b.P0, w = a.P0 - b.P0;
            double uu = Vector3D.Dot(u, u), uv = Vector3D.Dot(u, v), vv = Vector3D.Dot(v, v);
            double uw = Vector3D.Dot(u, w), vw = Vector3D.Dot(v, w);
            double den = uu * vv - uv * uv;
            if (Math.Abs(den) < 1e-12 * Math.Max(1, uu * vv))
                return false;
            double s = (uv * vw - vv * uw) / den, t = (uu * vw - uv * uw) / den;
            if (!extendEnds)
            {
                s = Math.Max(0, Math.Min(1, s));
                t = Math.Max(0, Math.Min(1, t));
            }
            pa = a.P0 + u * s;
            pb = b.P0 + v * t;
            return true;
        }
    }

    public struct IndexLine
    {
        public int V1, V2;
        public IndexLine(int v1, int v2) { V1 = v1; V2 = v2; }
    }

    public class IndexTriangle
    {
        public int V1, V2, V3;
        public IndexTriangle(int v1, int v2, int v3) { V1 = v1; V2 = v2; V3 = v3; }
    }
}
