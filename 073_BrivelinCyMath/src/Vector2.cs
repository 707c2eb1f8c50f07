using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath
{
  /// <summary>
  /// 2D vector or point. A reference type: polygons and lines hold their points by reference and
  /// change them in place.
  /// </summary>
  [Serializable]
  public class Vector2 : ICloneable, ISerializable, ICopyable<Vector2>, IComparer<Vector2>
  {
    #region FIELDS

    public double x;
    public double y;

    [NonSerialized]
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Vector2()
    {
    }

    public Vector2(double x, double y)
    {
      this.x = x;
      this.y = y;
    }

    public Vector2(double x, double y, object tag)
    {
      this.x = x;
      this.y = y;
      this.tag = tag;
    }

    /// <summary>
    /// Copy ctor (the tag is taken along).
    /// </summary>
    public Vector2(Vector2 v)
    {
      this.x = v.x;
      this.y = v.y;
      this.tag = v.tag;
    }

    /// <summary>
    /// Drops the z coordinate.
    /// </summary>
    public Vector2(Vector3 v)
    {
      this.x = v.x;
      this.y = v.y;
      this.tag = v.Tag;
    }

    /// <summary>
    /// Projects the 3D vector along the given axis, or into the given axis plane: the two other
    /// coordinates stay.
    /// </summary>
    public Vector2(Vector3 v, Util.AxisType axis)
    {
      switch (axis)
      {
        case Util.AxisType.X:
        case Util.AxisType.YZ:
        case Util.AxisType.AxisYZ:
          this.x = v.y;
          this.y = v.z;
          break;
        case Util.AxisType.Y:
        case Util.AxisType.X_Z:
        case Util.AxisType.Front:
        // 068 Tools/SolidToolRotation.cs:125-181 keeps x along the axis and lifts by the projection's y along Z
        case Util.AxisType.ZX:
          this.x = v.x;
          this.y = v.z;
          break;
        // XZ keeps x and y as Z does: the solar plant's grid (060 CaltaRa BaseSolarPlantProperties) projects its
        // area with XZ where its twin (060 Brivelin/CyAEC) projects with Z, and the roof structure tests plan
        // points (x, y) against surfaces projected with XZ
        default:
          this.x = v.x;
          this.y = v.y;
          break;
      }
    }

    protected Vector2(SerializationInfo info, StreamingContext context)
    {
      this.x = info.GetDouble("x");
      this.y = info.GetDouble("y");
    }

    #endregion // CONSTRUCTORS

    #region STATIC PROPERTIES

    /// <summary>
    /// New zero vector (a fresh object each time, so callers may change it).
    /// </summary>
    public static Vector2 zeroVector
    {
      get { return new Vector2(0.0, 0.0); }
    }

    public static Vector2 unitX
    {
      get { return new Vector2(1.0, 0.0); }
    }

    public static Vector2 unitY
    {
      get { return new Vector2(0.0, 1.0); }
    }

    #endregion // STATIC PROPERTIES

    #region PROPERTIES

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    /// <summary>
    /// Euclidean length; setting it scales the vector (a zero vector stays zero).
    /// </summary>
    public double Length
    {
      get { return Math.Sqrt(x * x + y * y); }
      set
      {
        double l = Length;
        if (l > 0.0)
          Scale(value / l);
      }
    }

    public double LengthSquared
    {
      get { return x * x + y * y; }
    }

    /// <summary>
    /// Angle to the x axis in radians (-PI..PI].
    /// </summary>
    public double Angle
    {
      get { return Math.Atan2(y, x); }
    }


    #endregion // PROPERTIES

    #region METHODS

    public void Set(double x, double y)
    {
      this.x = x;
      this.y = y;
    }

    public virtual object Clone()
    {
      return new Vector2(this);
    }

    public void CopyValuesTo(Vector2 destination)
    {
      destination.x = this.x;
      destination.y = this.y;
    }

    public void CopyValuesFrom(Vector2 source)
    {
      this.x = source.x;
      this.y = source.y;
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("x", this.x);
      info.AddValue("y", this.y);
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
      }
      return l;
    }

    public void Invert()
    {
      this.x = -this.x;
      this.y = -this.y;
    }

    public void Translate(double dx, double dy)
    {
      this.x += dx;
      this.y += dy;
    }

    public void Translate(Vector2 translation)
    {
      this.x += translation.x;
      this.y += translation.y;
    }

    public void Scale(double s)
    {
      this.x *= s;
      this.y *= s;
    }

    public void Scale(double sx, double sy)
    {
      this.x *= sx;
      this.y *= sy;
    }

    /// <summary>
    /// Rotates around zero.
    /// </summary>
    public void Rotate(double angle)
    {
      this.Rotate(0.0, 0.0, Math.Sin(angle), Math.Cos(angle));
    }

    /// <summary>
    /// Rotates around the center.
    /// </summary>
    public void Rotate(Vector2 center, double angle)
    {
      this.Rotate(center.x, center.y, Math.Sin(angle), Math.Cos(angle));
    }

    /// <summary>
    /// Rotates around the center with precomputed sine and cosine.
    /// </summary>
    public void Rotate(Vector2 center, double sinA, double cosA)
    {
      this.Rotate(center.x, center.y, sinA, cosA);
    }

    void Rotate(double cx, double cy, double sinA, double cosA)
    {
      double dx = this.x - cx;
      double dy = this.y - cy;
      this.x = cx + dx * cosA - dy * sinA;
      this.y = cy + dx * sinA + dy * cosA;
    }

    /// <summary>
    /// Transforms the point (z = 0) by the matrix.
    /// </summary>
    public void Transform(Matrix4 matrix)
    {
      double nx = x * matrix[0, 0] + y * matrix[1, 0] + matrix[3, 0];
      double ny = x * matrix[0, 1] + y * matrix[1, 1] + matrix[3, 1];
      this.x = nx;
      this.y = ny;
    }

    /// <summary>
    /// Transforms the point (z = 0) by the matrix.
    /// </summary>
    public void Transform(Matrix34 matrix)
    {
      double nx = x * matrix[0, 0] + y * matrix[1, 0] + matrix[3, 0];
      double ny = x * matrix[0, 1] + y * matrix[1, 1] + matrix[3, 1];
      this.x = nx;
      this.y = ny;
    }

    public void SetValues(double x, double y)
    {
      this.x = x;
      this.y = y;
    }

    /// <summary>
    /// Limits both coordinates to min..max.
    /// </summary>
    public void Clamp(double min, double max)
    {
      x = Math.Max(min, Math.Min(max, x));
      y = Math.Max(min, Math.Min(max, y));
    }

    /// <summary>
    /// Copy pointing the other way.
    /// </summary>
    public Vector2 Inverted()
    {
      return new Vector2(-x, -y);
    }

    /// <summary>
    /// Unit length copy.
    /// </summary>
    public Vector2 Normalized()
    {
      return Normalize(this);
    }

    /// <summary>
    /// Copy turned by +90 degrees (counter clockwise, to the left).
    /// </summary>
    public Vector2 Perpendiculared()
    {
      return new Vector2(-y, x);
    }

    /// <summary>
    /// Copy turned by -90 degrees (clockwise, to the right).
    /// </summary>
    public Vector2 PerpendicularedRight()
    {
      return new Vector2(y, -x);
    }

    /// <summary>
    /// Turns the vector by +90 degrees (counter clockwise, to the left).
    /// </summary>
    public void Perpendicular()
    {
      double t = x;
      x = -y;
      y = t;
    }

    /// <summary>
    /// Copy turned by -90 degrees (clockwise, to the right).
    /// </summary>
    public Vector2 PerpendicularRight()
    {
      return new Vector2(y, -x);
    }

    /// <summary>
    /// Orders points by x, then y.
    /// </summary>
    public int Compare(Vector2 a, Vector2 b)
    {
      int c = a.x.CompareTo(b.x);
      return c != 0 ? c : a.y.CompareTo(b.y);
    }

    /// <summary>
    /// The point moved by distance along direction (direction taken as it is), as a new vector.
    /// </summary>
    public Vector2 AddedToPoint(double distance, Vector2 direction)
    {
      return new Vector2(x + direction.x * distance, y + direction.y * distance);
    }

    /// <summary>
    /// Moves this point by distance along direction (direction taken as it is).
    /// </summary>
    public void AddToPoint(double distance, Vector2 direction)
    {
      x += direction.x * distance;
      y += direction.y * distance;
    }

    /// <summary>
    /// this - v as a new vector.
    /// </summary>
    public Vector2 Subtracted(Vector2 v)
    {
      return new Vector2(x - v.x, y - v.y);
    }

    /// <summary>
    /// Moved copy.
    /// </summary>
    public Vector2 Translated(Vector2 offset)
    {
      return new Vector2(x + offset.x, y + offset.y);
    }

    /// <summary>
    /// Point halfway between this point and v.
    /// </summary>
    public Vector2 MidPoint(Vector2 v)
    {
      return MidPoint(this, v);
    }

    /// <summary>
    /// Unit vector from v to this point.
    /// </summary>
    public Vector2 SubtractNormalized(Vector2 v)
    {
      Vector2 d = new Vector2(x - v.x, y - v.y);
      d.Normalize();
      return d;
    }

    /// <summary>
    /// True for a direction pointing to negative x, or straight down (x = 0, y &lt; 0).
    /// </summary>
    public bool IsNegative()
    {
      if (Util.NearZero(x))
        return y < 0.0;
      return x < 0.0;
    }

    /// <summary>
    /// True when this point lies left of the directed line a-&gt;b.
    /// </summary>
    public bool OnLeftSide(Vector2 a, Vector2 b)
    {
      return this.GetSide(a, b) == Util.VectorSide.Left;
    }

    public double DotProduct(Vector2 v)
    {
      return x * v.x + y * v.y;
    }

    /// <summary>
    /// z of the cross product (positive when v lies counter clockwise of this).
    /// </summary>
    public double CrossProduct(Vector2 v)
    {
      return x * v.y - y * v.x;
    }

    public double GetDistanceTo(Vector2 v)
    {
      double dx = v.x - x;
      double dy = v.y - y;
      return Math.Sqrt(dx * dx + dy * dy);
    }

    /// <summary>
    /// Distance to the infinite line.
    /// </summary>
    public double GetDistanceTo(Torvolio.CyMath.Geo2D.Line2 line)
    {
      return Math.Abs(line.GetDistanceTo(this));
    }

    public double GetDistanceTo(double px, double py)
    {
      double dx = px - x;
      double dy = py - y;
      return Math.Sqrt(dx * dx + dy * dy);
    }

    /// <summary>
    /// Angle from this vector to v, counter clockwise positive (-PI..PI].
    /// </summary>
    public double GetAngleTo(Vector2 v)
    {
      return Math.Atan2(this.CrossProduct(v), this.DotProduct(v));
    }

    public bool NearEqual(Vector2 v)
    {
      return NearEqual(this, v, Util.Epsilon);
    }

    public bool NearEqual(Vector2 v, double tolerance)
    {
      return NearEqual(this, v, tolerance);
    }

    public bool NearZero()
    {
      return Util.NearZero(x) && Util.NearZero(y);
    }

    /// <summary>
    /// Checks if this point lies on the segment a-b (ends included), default tolerance.
    /// </summary>
    public bool OnLineSegment(Vector2 a, Vector2 b)
    {
      return this.OnLineSegment(a, b, true, Util.Epsilon);
    }

    /// <summary>
    /// Checks if this point lies on the segment a-b (default tolerance); the ends count when
    /// includeEnds.
    /// </summary>
    public bool OnLineSegment(Vector2 a, Vector2 b, bool includeEnds)
    {
      return this.OnLineSegment(a, b, includeEnds, Util.Epsilon);
    }

    /// <summary>
    /// Checks if this point lies within eps of the segment a-b; the ends count when includeEnds.
    /// </summary>
    public bool OnLineSegment(Vector2 a, Vector2 b, bool includeEnds, double eps)
    {
      double dx = b.x - a.x;
      double dy = b.y - a.y;
      double len2 = dx * dx + dy * dy;
      if (len2 <= 0.0)
        return includeEnds && this.GetDistanceTo(a) <= eps;

      double lambda = ((x - a.x) * dx + (y - a.y) * dy) / len2;
      double len = Math.Sqrt(len2);
      double along = lambda * len;
      if (along < -eps || along > len + eps)
        return false;
      if (!includeEnds && (this.GetDistanceTo(a) <= eps || this.GetDistanceTo(b) <= eps))
        return false;

      double px = a.x + lambda * dx;
      double py = a.y + lambda * dy;
      return this.GetDistanceTo(px, py) <= eps;
    }

    /// <summary>
    /// Side of the directed line a-&gt;b this point lies on.
    /// </summary>
    public Util.VectorSide GetSide(Vector2 a, Vector2 b)
    {
      double c = (b.x - a.x) * (y - a.y) - (b.y - a.y) * (x - a.x);
      if (Util.NearZero(c))
        return Util.VectorSide.On;
      return c > 0.0 ? Util.VectorSide.Left : Util.VectorSide.Right;
    }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "({0}, {1})", x, y);
    }

    public override bool Equals(object obj)
    {
      Vector2 v = obj as Vector2;
      if ((object)v == null)
        return false;
      return v.x == x && v.y == y;
    }

    public override int GetHashCode()
    {
      return x.GetHashCode() ^ (y.GetHashCode() * 397);
    }

    #endregion // METHODS

    #region STATIC METHODS

    public static bool NearEqual(Vector2 a, Vector2 b)
    {
      return NearEqual(a, b, Util.Epsilon);
    }

    public static bool NearEqual(Vector2 a, Vector2 b, double tolerance)
    {
      return Math.Abs(a.x - b.x) < tolerance && Math.Abs(a.y - b.y) < tolerance;
    }

    /// <summary>
    /// True when the distance of a and b is lower than the tolerance.
    /// </summary>
    public static bool TestDistanceLower(Vector2 a, Vector2 b, double tolerance)
    {
      double dx = a.x - b.x;
      double dy = a.y - b.y;
      return dx * dx + dy * dy < tolerance * tolerance;
    }

    public static Vector2 Normalize(Vector2 v)
    {
      Vector2 r = new Vector2(v.x, v.y);
      r.Normalize();
      return r;
    }

    public static Vector2 MidPoint(Vector2 a, Vector2 b)
    {
      return new Vector2(0.5 * (a.x + b.x), 0.5 * (a.y + b.y));
    }

    /// <summary>
    /// Unit vector with the given angle to the x axis.
    /// </summary>
    public static Vector2 Vector2FromAngle(double angle)
    {
      return new Vector2(Math.Cos(angle), Math.Sin(angle));
    }

    /// <summary>
    /// Parameter of the plumb foot of point p on the line a-b (0 at a, 1 at b).
    /// </summary>
    public static double CalcLambdaPlumb(Vector2 p, Vector2 a, Vector2 b)
    {
      double dx = b.x - a.x;
      double dy = b.y - a.y;
      double len2 = dx * dx + dy * dy;
      if (len2 <= 0.0)
        return 0.0;
      return ((p.x - a.x) * dx + (p.y - a.y) * dy) / len2;
    }

    /// <summary>
    /// Distance of point p to the infinite line through a and b.
    /// </summary>
    public static double DistancePointLine(Vector2 p, Vector2 a, Vector2 b)
    {
      double dx = b.x - a.x;
      double dy = b.y - a.y;
      double len = Math.Sqrt(dx * dx + dy * dy);
      if (len <= 0.0)
        return p.GetDistanceTo(a);
      return Math.Abs(dx * (p.y - a.y) - dy * (p.x - a.x)) / len;
    }

    /// <summary>
    /// Checks if point p lies within tolerance of the segment a-b (ends included).
    /// </summary>
    public static bool IsPointOnLine(Vector2 p, Vector2 a, Vector2 b, double tolerance)
    {
      double lambda = CalcLambdaPlumb(p, a, b);
      Vector2 nearest = lambda <= 0.0 ? a : lambda >= 1.0 ? b : a + (b - a) * lambda;
      return p.GetDistanceTo(nearest) <= tolerance;
    }

    /// <summary>
    /// Foot of the perpendicular from p on the infinite line through a and b; null when a and b
    /// coincide (no line).
    /// </summary>
    public static Vector2 SounderPoint(Vector2 p, Vector2 a, Vector2 b)
    {
      if (a.x == b.x && a.y == b.y)
        return null;
      return a + (b - a) * CalcLambdaPlumb(p, a, b);
    }

    /// <summary>
    /// Intersection of the infinite lines a1-a2 and b1-b2; null when they are parallel.
    /// </summary>
    public static Vector2 InterSectionTwoRays(Vector2 a1, Vector2 a2, Vector2 b1, Vector2 b2)
    {
      double dax = a2.x - a1.x;
      double day = a2.y - a1.y;
      double dbx = b2.x - b1.x;
      double dby = b2.y - b1.y;
      double den = dax * dby - day * dbx;
      if (Math.Abs(den) < Util.Epsilon8)
        return null;
      double t = ((b1.x - a1.x) * dby - (b1.y - a1.y) * dbx) / den;
      return new Vector2(a1.x + t * dax, a1.y + t * day);
    }

    /// <summary>
    /// True when the segments a1-a2 and b1-b2 lie on one line (within tolerance) and share a
    /// stretch longer than minOverlap (a negative value lets segments that nearly touch count).
    /// </summary>
    public static bool OverlapingTwoLines(Vector2 a1, Vector2 a2, Vector2 b1, Vector2 b2, double tolerance, double minOverlap)
    {
      double len = a1.GetDistanceTo(a2);
      if (len <= tolerance)
        return false;
      if (DistancePointLine(b1, a1, a2) > tolerance || DistancePointLine(b2, a1, a2) > tolerance)
        return false;

      double t1 = CalcLambdaPlumb(b1, a1, a2) * len;
      double t2 = CalcLambdaPlumb(b2, a1, a2) * len;
      double overlap = Math.Min(len, Math.Max(t1, t2)) - Math.Max(0.0, Math.Min(t1, t2));
      return overlap > minOverlap;
    }

    /// <summary>
    /// Angle at the middle point p2 between the legs to p1 and p3 (0..PI).
    /// </summary>
    public static double AngleBetweenThreePoints(Vector2 p1, Vector2 p2, Vector2 p3)
    {
      Vector2 a = p1 - p2;
      Vector2 b = p3 - p2;
      return Math.Abs(Math.Atan2(a.CrossProduct(b), a.DotProduct(b)));
    }

    #endregion // STATIC METHODS

    #region OPERATORS

    public static Vector2 operator +(Vector2 a, Vector2 b)
    {
      return new Vector2(a.x + b.x, a.y + b.y);
    }

    public static Vector2 operator -(Vector2 a, Vector2 b)
    {
      return new Vector2(a.x - b.x, a.y - b.y);
    }

    public static Vector2 operator -(Vector2 a)
    {
      return new Vector2(-a.x, -a.y);
    }

    public static Vector2 operator *(Vector2 a, double s)
    {
      return new Vector2(a.x * s, a.y * s);
    }

    public static Vector2 operator *(double s, Vector2 a)
    {
      return new Vector2(a.x * s, a.y * s);
    }

    /// <summary>
    /// Dot product.
    /// </summary>
    public static double operator *(Vector2 a, Vector2 b)
    {
      return a.x * b.x + a.y * b.y;
    }

    public static Vector2 operator /(Vector2 a, double s)
    {
      return new Vector2(a.x / s, a.y / s);
    }

    /// <summary>
    /// Exact value equality; two nulls are equal.
    /// </summary>
    public static bool operator ==(Vector2 a, Vector2 b)
    {
      if (ReferenceEquals(a, b))
        return true;
      if ((object)a == null || (object)b == null)
        return false;
      return a.x == b.x && a.y == b.y;
    }

    public static bool operator !=(Vector2 a, Vector2 b)
    {
      return !(a == b);
    }

    #endregion // OPERATORS
  }
}
