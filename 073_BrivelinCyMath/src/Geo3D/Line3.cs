using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// 3D line segment from p1 to p2. Parameters (lambda) run from 0 at p1 to 1 at p2.
  /// </summary>
  [Serializable]
  public class Line3 : IGeo3D, ICloneable, ISerializable, ICopyable<Line3>
  {
    #region FIELDS

    public Vector3 p1;
    public Vector3 p2;

    [NonSerialized]
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Line3()
    {
      this.p1 = new Vector3();
      this.p2 = new Vector3();
    }

    /// <summary>
    /// Line between copies of the given points.
    /// </summary>
    public Line3(Vector3 p1, Vector3 p2)
    {
      this.p1 = new Vector3(p1);
      this.p2 = new Vector3(p2);
    }

    public Line3(double x1, double y1, double z1, double x2, double y2, double z2)
    {
      this.p1 = new Vector3(x1, y1, z1);
      this.p2 = new Vector3(x2, y2, z2);
    }

    /// <summary>
    /// Line from origin in the direction, of the given length.
    /// </summary>
    public Line3(Vector3 origin, Vector3 direction, double length)
    {
      this.p1 = new Vector3(origin);
      this.p2 = origin + Vector3.Normalize(direction) * length;
    }

    public Line3(Line3 line)
    {
      if (line == null)
        throw new BaseArgumentNullException("line");
      this.p1 = new Vector3(line.p1);
      this.p2 = new Vector3(line.p2);
    }

    /// <summary>
    /// 2D line at the given height.
    /// </summary>
    public Line3(Torvolio.CyMath.Geo2D.Line2 line, double z)
    {
      this.p1 = new Vector3(line.p1, z);
      this.p2 = new Vector3(line.p2, z);
    }

    /// <summary>
    /// 2D line at z = 0.
    /// </summary>
    public Line3(Torvolio.CyMath.Geo2D.Line2 line)
      : this(line, 0.0)
    {
    }

    protected Line3(SerializationInfo info, StreamingContext context)
    {
      this.p1 = (Vector3)info.GetValue("p1", typeof(Vector3));
      this.p2 = (Vector3)info.GetValue("p2", typeof(Vector3));
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public double Length
    {
      get { return p1.GetDistanceTo(p2); }
    }

    /// <summary>
    /// Angle of the xy projection of p1-&gt;p2 to the x axis.
    /// </summary>
    public double Angle
    {
      get { return Math.Atan2(p2.y - p1.y, p2.x - p1.x); }
    }

    /// <summary>
    /// Unit direction p1-&gt;p2.
    /// </summary>
    public Vector3 Direction
    {
      get { return GetDirection(true); }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    public Vector3 MidPoint
    {
      get { return Vector3.MidPoint(p1, p2); }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Line3(this);
    }

    public void CopyValuesTo(Line3 destination)
    {
      p1.CopyValuesTo(destination.p1);
      p2.CopyValuesTo(destination.p2);
    }

    public void CopyValuesFrom(Line3 source)
    {
      source.CopyValuesTo(this);
    }

    public void CopyValuesFrom(IGeo3D source)
    {
      this.CopyValuesFrom((Line3)source);
    }

    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      info.AddValue("p1", p1);
      info.AddValue("p2", p2);
    }

    public BBox3 GetBBox()
    {
      BBox3 box = new BBox3();
      box.AddPoint(p1);
      box.AddPoint(p2);
      return box;
    }

    public void Transform(Matrix4 matrix)
    {
      p1.Transform(matrix);
      p2.Transform(matrix);
    }

    public void Transform(Matrix34 matrix)
    {
      p1.Transform(matrix);
      p2.Transform(matrix);
    }

    public void Translate(Vector3 translation)
    {
      p1.Translate(translation);
      p2.Translate(translation);
    }

    public void Translate(double dx, double dy, double dz)
    {
      p1.Translate(dx, dy, dz);
      p2.Translate(dx, dy, dz);
    }

    /// <summary>
    /// Rotates both ends by angle around the axis through center.
    /// </summary>
    public void Rotate(Vector3 center, Vector3 axis, double angle)
    {
      p1.Rotate(center, axis, angle);
      p2.Rotate(center, axis, angle);
    }

    /// <summary>
    /// Turns the line around (p1 and p2 exchanged).
    /// </summary>
    public void SwapPoints()
    {
      Vector3 t = p1;
      p1 = p2;
      p2 = t;
    }

    public void Reverse()
    {
      this.SwapPoints();
    }

    public Vector3 GetDirection()
    {
      return p2 - p1;
    }

    /// <summary>
    /// Direction p1-&gt;p2, of unit length when normalize.
    /// </summary>
    public Vector3 GetDirection(bool normalize)
    {
      Vector3 d = p2 - p1;
      if (normalize)
        d.Normalize();
      return d;
    }

    /// <summary>
    /// Lengthens the line by atStart before p1 and by atEnd after p2 (negative values shorten it).
    /// </summary>
    public void Extend(double atStart, double atEnd)
    {
      Vector3 d = GetDirection(true);
      Vector3 a = p1 - d * atStart;
      Vector3 b = p2 + d * atEnd;
      p1.CopyValuesFrom(a);
      p2.CopyValuesFrom(b);
    }

    /// <summary>
    /// Point at the given distance from p1 in direction of p2.
    /// </summary>
    public Vector3 CreateCollinearPoint(double distance)
    {
      return p1 + GetDirection(true) * distance;
    }

    /// <summary>
    /// Point at parameter lambda (0 = p1, 1 = p2).
    /// </summary>
    public Vector3 CreateCollinearPointEx(double lambda)
    {
      return p1 + (p2 - p1) * lambda;
    }

    /// <summary>
    /// Parameter of the plumb foot of the point (0 = p1, 1 = p2).
    /// </summary>
    public double GetLambdaPlumb(Vector3 point)
    {
      return Vector3.GetLambdaPlumb(p1, p2, point);
    }

    /// <summary>
    /// Plumb foot of the point on the infinite line.
    /// </summary>
    public Vector3 PerpendicularPoint(Vector3 point)
    {
      return CreateCollinearPointEx(GetLambdaPlumb(point));
    }

    /// <summary>
    /// Plumb foot of the point on the infinite line.
    /// </summary>
    public Vector3 Project(Vector3 point)
    {
      return PerpendicularPoint(point);
    }

    /// <summary>
    /// Plumb foot of the point on the infinite line through a and b.
    /// </summary>
    public static Vector3 PerpendicularPoint(Vector3 a, Vector3 b, Vector3 point)
    {
      double lambda = 0.0;
      return Vector3.PlumbPoint(point, a, b, ref lambda);
    }

    /// <summary>
    /// Distance of the point to the infinite line.
    /// </summary>
    public double GetDistanceTo(Vector3 point)
    {
      return point.GetDistanceTo(PerpendicularPoint(point));
    }

    /// <summary>
    /// True when the point lies on the segment (ends included).
    /// </summary>
    public bool OnLineSegment(Vector3 point)
    {
      return Vector3.OnLineSegment(point, p1, p2, Util.Epsilon);
    }

    public bool OnLineSegment(Vector3 point, double tolerance)
    {
      return Vector3.OnLineSegment(point, p1, p2, tolerance);
    }

    /// <summary>
    /// True when the point lies within tolerance of the segment (ends included); lambda gets
    /// the parameter of its plumb foot.
    /// </summary>
    public bool OnLineSegment(Vector3 point, double tolerance, ref double lambda)
    {
      lambda = GetLambdaPlumb(point);
      return Vector3.OnLineSegment(point, p1, p2, tolerance);
    }

    public bool IsParallelTo(Line3 line)
    {
      return GetDirection().IsParallelTo(line.GetDirection());
    }

    public bool NearEqual(Line3 line)
    {
      return p1.NearEqual(line.p1) && p2.NearEqual(line.p2);
    }

    public bool NearEqual(Line3 line, double tolerance)
    {
      return p1.NearEqual(line.p1, tolerance) && p2.NearEqual(line.p2, tolerance);
    }

    /// <summary>
    /// True when the lines have near equal end points; with ignoreDirection also when they run
    /// the other way (p1 on the other's p2 and p2 on its p1).
    /// </summary>
    public bool NearEqual(Line3 line, bool ignoreDirection)
    {
      return NearEqual(line) || (ignoreDirection && p1.NearEqual(line.p2) && p2.NearEqual(line.p1));
    }

    /// <summary>
    /// Copy moved horizontally by distance to the right of p1-&gt;p2 (seen from above).
    /// </summary>
    public Line3 CreateParallel(double distance)
    {
      Line3 l = new Line3();
      this.CreateParallelEx(distance, Vector3.unitZ, l);
      return l;
    }

    /// <summary>
    /// Copy moved horizontally by distance to the right of p1-&gt;p2 (seen from above); the
    /// heights stay.
    /// </summary>
    public Line3 CreateParallel3D(double distance)
    {
      return this.CreateParallel(distance);
    }

    /// <summary>
    /// Signed angle of the line against the plane (positive when p2 lies on the positive side
    /// of the plane's normal axis).
    /// </summary>
    public double GetAngleTo(Util.PlaneType plane)
    {
      Vector3 d = GetDirection();
      double up, flat;
      switch (plane)
      {
        case Util.PlaneType.XZ:
          up = d.y;
          flat = Math.Sqrt(d.x * d.x + d.z * d.z);
          break;
        case Util.PlaneType.YZ:
          up = d.x;
          flat = Math.Sqrt(d.y * d.y + d.z * d.z);
          break;
        default:
          up = d.z;
          flat = Math.Sqrt(d.x * d.x + d.y * d.y);
          break;
      }
      return Math.Atan2(up, flat);
    }

    /// <summary>
    /// Where the infinite line pierces the plane (normal, point); null when parallel.
    /// </summary>
    public Vector3 IntersectionPlaneNew(Vector3 planeNormal, Vector3 planePoint)
    {
      return Vector3.IntersectionLinePlane(p1, p2, planePoint, planeNormal);
    }

    /// <summary>
    /// Copy moved within the plane by distance to the right of p1-&gt;p2 (seen against the
    /// plane normal).
    /// </summary>
    public Line3 CreateParallelEx(double distance, Plane plane)
    {
      Line3 l = new Line3();
      this.CreateParallelEx(distance, plane.Normal, l);
      return l;
    }

    /// <summary>
    /// Writes the copy moved within the plane into result.
    /// </summary>
    public void CreateParallelEx(double distance, Plane plane, Line3 result)
    {
      this.CreateParallelEx(distance, plane.Normal, result);
    }

    void CreateParallelEx(double distance, Vector3 normal, Line3 result)
    {
      Vector3 offset = GetDirection(true).CrossProduct(normal);
      offset.Normalize();
      offset.Scale(distance);
      Vector3 a = p1 + offset;
      Vector3 b = p2 + offset;
      result.p1.CopyValuesFrom(a);
      result.p2.CopyValuesFrom(b);
    }

    /// <summary>
    /// Intersection of the infinite lines: the point of this line nearest to the other. It
    /// counts when the lines come closer than Poly2's distance tolerance and are not parallel.
    /// </summary>
    public IntersectionResult Intersection(Line3 line)
    {
      Vector3 da = p2 - p1;
      Vector3 db = line.p2 - line.p1;
      Vector3 w = p1 - line.p1;
      double a = da.DotProduct(da);
      double b = da.DotProduct(db);
      double c = db.DotProduct(db);
      double d = da.DotProduct(w);
      double e = db.DotProduct(w);
      double den = a * c - b * b;
      if (a <= 0.0 || c <= 0.0 || den <= Util.Epsilon8 * a * c)
        return new IntersectionResult();

      double lambdaA = (b * e - c * d) / den;
      double lambdaB = (a * e - b * d) / den;
      Vector3 pa = p1 + da * lambdaA;
      Vector3 pb = line.p1 + db * lambdaB;
      if (pa.GetDistanceTo(pb) > Torvolio.CyMath.Geo2D.Poly2.EpsilonDist)
        return new IntersectionResult();
      return new IntersectionResult(pa, lambdaA, lambdaB);
    }

    /// <summary>
    /// Intersection of the lines as Intersection(Line3) finds it; the result tells also whether
    /// the point lies on both segments.
    /// </summary>
    public IntersectionResult IntersectionNew(Line3 line)
    {
      return this.Intersection(line);
    }

    /// <summary>
    /// Distance from p1 along the line to the foot of the perpendicular from p (negative before
    /// p1).
    /// </summary>
    public double GetLambdaPerpendicular(Vector3 p)
    {
      return GetLambdaPlumb(p) * Length;
    }

    /// <summary>
    /// dy/dx of the line seen from above (infinite for a line along y).
    /// </summary>
    public double Slope
    {
      get { return (p2.y - p1.y) / (p2.x - p1.x); }
    }

    public override string ToString()
    {
      return "Line3 " + p1 + " - " + p2;
    }

    #endregion // METHODS
  }
}
