using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath
{
  /// <summary>
  /// 3D vector or point. A reference type: polygons and lines hold their points by reference and
  /// change them in place.
  /// </summary>
  [Serializable]
  public class Vector3 : IGeo3D, ICloneable, ISerializable, ICopyable<Vector3>, IComparer<Vector3>
  {
    #region FIELDS

    public double x;
    public double y;
    public double z;

    [NonSerialized]
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Vector3()
    {
    }

    public Vector3(double x, double y, double z)
    {
      this.x = x;
      this.y = y;
      this.z = z;
    }

    /// <summary>
    /// Point of the plane z = 0.
    /// </summary>
    public Vector3(double x, double y)
    {
      this.x = x;
      this.y = y;
    }

    public Vector3(double x, double y, double z, object tag)
    {
      this.x = x;
      this.y = y;
      this.z = z;
      this.tag = tag;
    }

    /// <summary>
    /// Copy ctor (the tag is taken along).
    /// </summary>
    public Vector3(Vector3 v)
    {
      this.x = v.x;
      this.y = v.y;
      this.z = v.z;
      this.tag = v.tag;
    }

    /// <summary>
    /// 2D point at z = 0.
    /// </summary>
    public Vector3(Vector2 v)
    {
      this.x = v.x;
      this.y = v.y;
      this.tag = v.Tag;
    }

    /// <summary>
    /// 2D point at the given height.
    /// </summary>
    public Vector3(Vector2 v, double z)
    {
      this.x = v.x;
      this.y = v.y;
      this.z = z;
      this.tag = v.Tag;
    }

    public Vector3(double[] values)
    {
      this.x = values[0];
      this.y = values[1];
      this.z = values[2];
    }

    protected Vector3(SerializationInfo info, StreamingContext context)
    {
      this.x = info.GetDouble("x");
      this.y = info.GetDouble("y");
      this.z = info.GetDouble("z");
    }

    #endregion // CONSTRUCTORS

    #region STATIC PROPERTIES

    // Each returns a fresh object, so callers may change it.

    public static Vector3 zeroVector { get { return new Vector3(0.0, 0.0, 0.0); } }
    public static Vector3 unitX { get { return new Vector3(1.0, 0.0, 0.0); } }
    public static Vector3 unitY { get { return new Vector3(0.0, 1.0, 0.0); } }
    public static Vector3 unitZ { get { return new Vector3(0.0, 0.0, 1.0); } }
    public static Vector3 negativeUnitX { get { return new Vector3(-1.0, 0.0, 0.0); } }
    public static Vector3 negativeUnitY { get { return new Vector3(0.0, -1.0, 0.0); } }
    public static Vector3 negativeUnitZ { get { return new Vector3(0.0, 0.0, -1.0); } }

    #endregion // STATIC PROPERTIES

    #region PROPERTIES

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    public double Length
    {
      get { return Math.Sqrt(x * x + y * y + z * z); }
    }


    public double LengthSquared
    {
      get { return x * x + y * y + z * z; }
    }

    /// <summary>
    /// Angle of the xy projection to the x axis.
    /// </summary>
    public double Angle
    {
      get { return Math.Atan2(y, x); }
    }

    public double this[int index]
    {
      get
      {
        switch (index)
        {
          case 0: return x;
          case 1: return y;
          case 2: return z;
        }
        throw new ArgumentOutOfRangeException("index");
      }
      set
      {
        switch (index)
        {
          case 0: x = value; break;
          case 1: y = value; break;
          case 2: z = value; break;
          default: throw new ArgumentOutOfRangeException("index");
        }
      }
    }

    #endregion // PROPERTIES

    #region METHODS

    public void Set(double x, double y, double z)
    {
      this.x = x;
      this.y = y;
      this.z = z;
    }

    public virtual object Clone()
    {
      return new Vector3(this);
    }

    public void CopyValuesTo(Vector3 destination)
    {
      destination.x = this.x;
      destination.y = this.y;
      destination.z = this.z;
    }

    public void CopyValuesFrom(Vector3 source)
    {
      this.x = source.x;
      this.y = source.y;
      this.z = source.z;
    }

    /// <summary>
    /// Copies the coordinates of the source, which is a point.
    /// </summary>
    public void CopyValuesFrom(IGeo3D source)
    {
      this.CopyValuesFrom((Vector3)source);
    }

    /// <summary>
    /// The box of the point alone.
    /// </summary>
    public Torvolio.CyMath.Geo3D.BBox3 GetBBox()
    {
      return new Torvolio.CyMath.Geo3D.BBox3(this, this);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("x", this.x);
      info.AddValue("y", this.y);
      info.AddValue("z", this.z);
    }

    /// <summary>
    /// Scales to length 1 (a zero vector stays zero). Returns the former length.
    /// </summary>
    public double Normalize()
    {
      double l = this.Length;
      if (l > 0.0)
      {
        this.x /= l;
        this.y /= l;
        this.z /= l;
      }
      return l;
    }

    public void Invert()
    {
      x = -x;
      y = -y;
      z = -z;
    }

    public void Translate(double dx, double dy, double dz)
    {
      x += dx;
      y += dy;
      z += dz;
    }

    public void Translate(Vector3 translation)
    {
      x += translation.x;
      y += translation.y;
      z += translation.z;
    }

    public void Scale(double s)
    {
      x *= s;
      y *= s;
      z *= s;
    }

    public void Scale(double sx, double sy, double sz)
    {
      x *= sx;
      y *= sy;
      z *= sz;
    }

    /// <summary>
    /// Rotates around the axis through center (axis need not be unit length), in the sense of
    /// Matrix4.Rotation: clockwise looking down the axis (RotationZ(angle) maps x onto
    /// (cos, -sin)).
    /// </summary>
    public void Rotate(Vector3 center, Vector3 axis, double angle)
    {
      this.Rotate(center, axis, Math.Sin(angle), Math.Cos(angle));
    }

    /// <summary>
    /// Rotates around the axis through center with precomputed sine and cosine (Rodrigues).
    /// </summary>
    public void Rotate(Vector3 center, Vector3 axis, double sinA, double cosA)
    {
      Vector3 k = Normalize(axis);
      double px = x - center.x;
      double py = y - center.y;
      double pz = z - center.z;
      double dot = k.x * px + k.y * py + k.z * pz;
      double cx = k.z * py - k.y * pz;
      double cy = k.x * pz - k.z * px;
      double cz = k.y * px - k.x * py;
      x = center.x + px * cosA + cx * sinA + k.x * dot * (1.0 - cosA);
      y = center.y + py * cosA + cy * sinA + k.y * dot * (1.0 - cosA);
      z = center.z + pz * cosA + cz * sinA + k.z * dot * (1.0 - cosA);
    }

    /// <summary>
    /// Transforms the point by the matrix (with translation).
    /// </summary>
    public void Transform(Matrix4 m)
    {
      double nx = x * m[0, 0] + y * m[1, 0] + z * m[2, 0] + m[3, 0];
      double ny = x * m[0, 1] + y * m[1, 1] + z * m[2, 1] + m[3, 1];
      double nz = x * m[0, 2] + y * m[1, 2] + z * m[2, 2] + m[3, 2];
      double w = x * m[0, 3] + y * m[1, 3] + z * m[2, 3] + m[3, 3];
      if (w != 1.0 && w != 0.0)
      {
        nx /= w;
        ny /= w;
        nz /= w;
      }
      x = nx;
      y = ny;
      z = nz;
    }

    /// <summary>
    /// Transforms the point by the matrix (with translation).
    /// </summary>
    public void Transform(Matrix34 m)
    {
      double nx = x * m[0, 0] + y * m[1, 0] + z * m[2, 0] + m[3, 0];
      double ny = x * m[0, 1] + y * m[1, 1] + z * m[2, 1] + m[3, 1];
      double nz = x * m[0, 2] + y * m[1, 2] + z * m[2, 2] + m[3, 2];
      x = nx;
      y = ny;
      z = nz;
    }

    /// <summary>
    /// Transforms the direction by the matrix (without translation).
    /// </summary>
    public void TransformVector(Matrix4 m)
    {
      double nx = x * m[0, 0] + y * m[1, 0] + z * m[2, 0];
      double ny = x * m[0, 1] + y * m[1, 1] + z * m[2, 1];
      double nz = x * m[0, 2] + y * m[1, 2] + z * m[2, 2];
      x = nx;
      y = ny;
      z = nz;
    }

    public void SetValues(double x, double y, double z)
    {
      this.x = x;
      this.y = y;
      this.z = z;
    }

    /// <summary>
    /// Copy pointing the other way.
    /// </summary>
    public Vector3 Inverted()
    {
      return new Vector3(-x, -y, -z);
    }

    /// <summary>
    /// Unit length copy.
    /// </summary>
    public Vector3 Normalized()
    {
      return Normalize(this);
    }

    /// <summary>
    /// Transformed copy.
    /// </summary>
    public Vector3 Transformed(Matrix4 matrix)
    {
      Vector3 r = new Vector3(this);
      r.Transform(matrix);
      return r;
    }

    public Vector3 Transformed(Matrix34 matrix)
    {
      Vector3 r = new Vector3(this);
      r.Transform(matrix);
      return r;
    }

    /// <summary>
    /// Point halfway between this point and v.
    /// </summary>
    public Vector3 MidPoint(Vector3 v)
    {
      return MidPoint(this, v);
    }

    /// <summary>
    /// Moved copy.
    /// </summary>
    public Vector3 Translated(Vector3 offset)
    {
      return new Vector3(x + offset.x, y + offset.y, z + offset.z);
    }

    public Vector3 Translated(double dx, double dy, double dz)
    {
      return new Vector3(x + dx, y + dy, z + dz);
    }

    /// <summary>
    /// Transforms the direction by the matrix without its translation.
    /// </summary>
    public void TransformDirection(Matrix4 m)
    {
      this.TransformVector(m);
    }

    /// <summary>
    /// Transforms a normal with the inverse matrix of the transformation (multiplied by its
    /// transpose) and scales it to unit length.
    /// </summary>
    public void TransformNormal(Matrix4 inverseMatrix)
    {
      double nx = inverseMatrix[0, 0] * x + inverseMatrix[0, 1] * y + inverseMatrix[0, 2] * z;
      double ny = inverseMatrix[1, 0] * x + inverseMatrix[1, 1] * y + inverseMatrix[1, 2] * z;
      double nz = inverseMatrix[2, 0] * x + inverseMatrix[2, 1] * y + inverseMatrix[2, 2] * z;
      x = nx;
      y = ny;
      z = nz;
      Normalize();
    }

    /// <summary>
    /// Rotates around the z axis through zero.
    /// </summary>
    public void RotateZ(double angle)
    {
      this.RotateZ(zeroVector, angle);
    }

    /// <summary>
    /// Rotates around the vertical axis through center.
    /// </summary>
    public void RotateZ(Vector3 center, double angle)
    {
      double s = Math.Sin(angle), c = Math.Cos(angle);
      double dx = x - center.x, dy = y - center.y;
      x = center.x + dx * c - dy * s;
      y = center.y + dx * s + dy * c;
    }

    /// <summary>
    /// Mirrors the point in plan at the axis: x and y are reflected at the axis' xy projection,
    /// z stays.
    /// </summary>
    public void Mirror(Torvolio.CyMath.Geo3D.Line3 axis)
    {
      this.Mirror(axis, true);
    }

    /// <summary>
    /// Mirrors the point at the axis: in plan (x and y reflected at the axis' xy projection, z
    /// kept) when inPlan, else at the 3D line itself.
    /// </summary>
    public void Mirror(Torvolio.CyMath.Geo3D.Line3 axis, bool inPlan)
    {
      if (inPlan)
      {
        Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(axis);
        Vector2 foot = line.PerpendicularPoint(new Vector2(x, y));
        x = 2.0 * foot.x - x;
        y = 2.0 * foot.y - y;
        return;
      }
      Vector3 foot3 = axis.PerpendicularPoint(this);
      this.CopyValuesFrom(foot3 * 2.0 - this);
    }

    /// <summary>
    /// Orders points by x, then y, then z.
    /// </summary>
    public int Compare(Vector3 a, Vector3 b)
    {
      int c = a.x.CompareTo(b.x);
      if (c == 0)
        c = a.y.CompareTo(b.y);
      return c != 0 ? c : a.z.CompareTo(b.z);
    }

    /// <summary>
    /// Exchanges the coordinates with v.
    /// </summary>
    public void Swap(Vector3 v)
    {
      double t = x; x = v.x; v.x = t;
      t = y; y = v.y; v.y = t;
      t = z; z = v.z; v.z = t;
    }

    public double DotProduct(Vector3 v)
    {
      return x * v.x + y * v.y + z * v.z;
    }

    public Vector3 CrossProduct(Vector3 v)
    {
      return new Vector3(y * v.z - z * v.y, z * v.x - x * v.z, x * v.y - y * v.x);
    }

    public double GetDistanceTo(Vector3 v)
    {
      double dx = v.x - x;
      double dy = v.y - y;
      double dz = v.z - z;
      return Math.Sqrt(dx * dx + dy * dy + dz * dz);
    }

    /// <summary>
    /// Angle between this vector and v (0..PI).
    /// </summary>
    public double GetAngleTo(Vector3 v)
    {
      return Math.Atan2(this.CrossProduct(v).Length, this.DotProduct(v));
    }

    /// <summary>
    /// The axis the vector is mostly pointing along.
    /// </summary>
    public Util.AxisType GetNormalAxis()
    {
      double ax = Math.Abs(x);
      double ay = Math.Abs(y);
      double az = Math.Abs(z);
      if (az >= ax && az >= ay)
        return Util.AxisType.Z;
      if (ay >= ax)
        return Util.AxisType.Y;
      return Util.AxisType.X;
    }

    /// <summary>
    /// Some unit vector perpendicular to this one.
    /// </summary>
    public Vector3 GetPerpendicular()
    {
      Vector3 other = Math.Abs(x) < 0.9 ? unitX : unitY;
      Vector3 p = this.CrossProduct(other);
      p.Normalize();
      return p;
    }

    public bool NearEqual(Vector3 v)
    {
      return NearEqual(this, v, Util.Epsilon);
    }

    public bool NearEqual(Vector3 v, double tolerance)
    {
      return NearEqual(this, v, tolerance);
    }

    public bool NearZero()
    {
      return Util.NearZero(x) && Util.NearZero(y) && Util.NearZero(z);
    }

    public bool IsParallelTo(Vector3 v)
    {
      return Util.NearZero(Normalize(this).CrossProduct(Normalize(v)).Length);
    }

    public Vector2 ToVector2()
    {
      return new Vector2(x, y);
    }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "({0}, {1}, {2})", x, y, z);
    }

    public override bool Equals(object obj)
    {
      Vector3 v = obj as Vector3;
      if ((object)v == null)
        return false;
      return v.x == x && v.y == y && v.z == z;
    }

    public override int GetHashCode()
    {
      return x.GetHashCode() ^ (y.GetHashCode() * 397) ^ (z.GetHashCode() * 7919);
    }

    #endregion // METHODS

    #region STATIC METHODS

    /// <summary>
    /// Whether v lies at the same x and y (within Util.Epsilon), whatever its z.
    /// </summary>
    public bool NearEqualInXy(Vector3 v)
    {
      return (object)v != null && Util.NearEqual(this.x, v.x) && Util.NearEqual(this.y, v.y);
    }

    public static bool NearEqual(Vector3 a, Vector3 b)
    {
      return NearEqual(a, b, Util.Epsilon);
    }

    public static bool NearEqual(Vector3 a, Vector3 b, double tolerance)
    {
      return Math.Abs(a.x - b.x) < tolerance && Math.Abs(a.y - b.y) < tolerance && Math.Abs(a.z - b.z) < tolerance;
    }

    public static Vector3 Normalize(Vector3 v)
    {
      Vector3 r = new Vector3(v.x, v.y, v.z);
      r.Normalize();
      return r;
    }

    public static double DotProduct(Vector3 a, Vector3 b)
    {
      return a.x * b.x + a.y * b.y + a.z * b.z;
    }

    public static Vector3 CrossProduct(Vector3 a, Vector3 b)
    {
      return a.CrossProduct(b);
    }

    /// <summary>
    /// a . (b x c), six times the signed volume of the tetrahedron (0, a, b, c).
    /// </summary>
    public static double ScalarTripleProduct(Vector3 a, Vector3 b, Vector3 c)
    {
      return a.DotProduct(b.CrossProduct(c));
    }

    public static Vector3 Add(Vector3 a, Vector3 b)
    {
      return new Vector3(a.x + b.x, a.y + b.y, a.z + b.z);
    }

    public static Vector3 Subtract(Vector3 a, Vector3 b)
    {
      return new Vector3(a.x - b.x, a.y - b.y, a.z - b.z);
    }

    public static Vector3 MidPoint(Vector3 a, Vector3 b)
    {
      return new Vector3(0.5 * (a.x + b.x), 0.5 * (a.y + b.y), 0.5 * (a.z + b.z));
    }

    /// <summary>
    /// Centroid of the triangle.
    /// </summary>
    public static Vector3 CenterTriangle(Vector3 p1, Vector3 p2, Vector3 p3)
    {
      return new Vector3((p1.x + p2.x + p3.x) / 3.0, (p1.y + p2.y + p3.y) / 3.0, (p1.z + p2.z + p3.z) / 3.0);
    }

    /// <summary>
    /// Parameter of the plumb foot of point p on the line start-end (0 at start, 1 at end).
    /// </summary>
    public static double GetLambdaPlumb(Vector3 start, Vector3 end, Vector3 p)
    {
      Vector3 d = end - start;
      double len2 = d.LengthSquared;
      if (len2 <= 0.0)
        return 0.0;
      return (p - start).DotProduct(d) / len2;
    }

    /// <summary>
    /// Plumb foot of point p on the line a-b; lambda gets its parameter (0 at a, 1 at b).
    /// </summary>
    public static Vector3 PlumbPoint(Vector3 p, Vector3 a, Vector3 b, ref double lambda)
    {
      lambda = GetLambdaPlumb(a, b, p);
      return new Vector3(a.x + lambda * (b.x - a.x), a.y + lambda * (b.y - a.y), a.z + lambda * (b.z - a.z));
    }

    /// <summary>
    /// Checks if p lies within tolerance of the segment a-b (ends included).
    /// </summary>
    public static bool OnLineSegment(Vector3 p, Vector3 a, Vector3 b, double tolerance)
    {
      double lambda = 0.0;
      Vector3 foot = PlumbPoint(p, a, b, ref lambda);
      if (foot.GetDistanceTo(p) > tolerance)
        return false;
      double len = a.GetDistanceTo(b);
      return lambda * len >= -tolerance && lambda * len <= len + tolerance;
    }

    /// <summary>
    /// Where the line through p1 and p2 pierces the plane (point, normal); null when parallel.
    /// </summary>
    public static Vector3 IntersectionLinePlane(Vector3 p1, Vector3 p2, Vector3 planePoint, Vector3 planeNormal)
    {
      Vector3 d = p2 - p1;
      double den = planeNormal.DotProduct(d);
      if (Math.Abs(den) < Util.Epsilon8)
        return null;
      double t = planeNormal.DotProduct(planePoint - p1) / den;
      return new Vector3(p1.x + t * d.x, p1.y + t * d.y, p1.z + t * d.z);
    }

    /// <summary>
    /// Where the line through p1 and p2 pierces the plane (point, normal), written into result;
    /// false (result unchanged) when they are parallel.
    /// </summary>
    public static bool IntersectionLinePlane(Vector3 p1, Vector3 p2, Vector3 planePoint, Vector3 planeNormal, ref Vector3 result)
    {
      Vector3 p = IntersectionLinePlane(p1, p2, planePoint, planeNormal);
      if (p == null)
        return false;
      if (result == null)
        result = p;
      else
        result.CopyValuesFrom(p);
      return true;
    }

    /// <summary>
    /// Where the vertical line through q pierces the plane (point, normal); null for a vertical
    /// plane.
    /// </summary>
    public static Vector3 PiercingVertialWidthPlane(Vector3 q, Vector3 planePoint, Vector3 planeNormal)
    {
      if (Util.NearZero(planeNormal.z))
        return null;
      double z = planePoint.z - (planeNormal.x * (q.x - planePoint.x) + planeNormal.y * (q.y - planePoint.y)) / planeNormal.z;
      return new Vector3(q.x, q.y, z);
    }

    #endregion // STATIC METHODS

    #region OPERATORS

    public static Vector3 operator +(Vector3 a, Vector3 b)
    {
      return new Vector3(a.x + b.x, a.y + b.y, a.z + b.z);
    }

    public static Vector3 operator -(Vector3 a, Vector3 b)
    {
      return new Vector3(a.x - b.x, a.y - b.y, a.z - b.z);
    }

    public static Vector3 operator -(Vector3 a)
    {
      return new Vector3(-a.x, -a.y, -a.z);
    }

    public static Vector3 operator *(Vector3 a, double s)
    {
      return new Vector3(a.x * s, a.y * s, a.z * s);
    }

    public static Vector3 operator *(double s, Vector3 a)
    {
      return new Vector3(a.x * s, a.y * s, a.z * s);
    }

    /// <summary>
    /// Dot product.
    /// </summary>
    public static double operator *(Vector3 a, Vector3 b)
    {
      return a.x * b.x + a.y * b.y + a.z * b.z;
    }

    public static Vector3 operator /(Vector3 a, double s)
    {
      return new Vector3(a.x / s, a.y / s, a.z / s);
    }

    /// <summary>
    /// Exact value equality; two nulls are equal.
    /// </summary>
    public static bool operator ==(Vector3 a, Vector3 b)
    {
      if (ReferenceEquals(a, b))
        return true;
      if ((object)a == null || (object)b == null)
        return false;
      return a.x == b.x && a.y == b.y && a.z == b.z;
    }

    public static bool operator !=(Vector3 a, Vector3 b)
    {
      return !(a == b);
    }

    #endregion // OPERATORS
  }
}
