using System;
using System.Globalization;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Plane in normal form: all points p with Normal . p = D (Normal of unit length).
  /// </summary>
  [Serializable]
  public class Plane : ICloneable
  {
    #region FIELDS

    Vector3 normal;
    double d;
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// The xy plane.
    /// </summary>
    public Plane()
    {
      this.normal = new Vector3(0.0, 0.0, 1.0);
      this.d = 0.0;
    }

    public Plane(Vector3 normal, double d)
    {
      this.normal = Vector3.Normalize(normal);
      double l = normal.Length;
      this.d = l > 0.0 ? d / l : d;
    }

    /// <summary>
    /// Plane through the point with the given normal.
    /// </summary>
    public Plane(Vector3 normal, Vector3 point)
    {
      this.normal = Vector3.Normalize(normal);
      this.d = this.normal.DotProduct(point);
    }

    /// <summary>
    /// Plane through three points, normal by the right hand rule (p1, p2, p3 counter clockwise).
    /// </summary>
    public Plane(Vector3 p1, Vector3 p2, Vector3 p3)
    {
      this.normal = Vector3.Normalize((p2 - p1).CrossProduct(p3 - p1));
      this.d = this.normal.DotProduct(p1);
    }

    /// <summary>
    /// Plane of the polygon.
    /// </summary>
    public Plane(Poly3 poly)
    {
      Plane p = poly.GetPolygonPlane();
      this.normal = new Vector3(p.normal);
      this.d = p.d;
    }

    public Plane(Plane plane)
    {
      this.normal = new Vector3(plane.normal);
      this.d = plane.d;
    }

    #endregion // CONSTRUCTORS

    #region STATIC PROPERTIES

    public static Plane planeXY { get { return new Plane(Vector3.unitZ, 0.0); } }
    public static Plane planeXZ { get { return new Plane(Vector3.unitY, 0.0); } }
    public static Plane planeYZ { get { return new Plane(Vector3.unitX, 0.0); } }

    #endregion // STATIC PROPERTIES

    #region PROPERTIES

    public Vector3 Normal
    {
      get { return normal; }
      set { normal = value; }
    }

    /// <summary>
    /// Signed distance of the plane from zero along the normal.
    /// </summary>
    public double D
    {
      get { return d; }
      set { d = value; }
    }

    /// <summary>
    /// x component of the normal.
    /// </summary>
    public double A
    {
      get { return normal.x; }
      set { normal.x = value; }
    }

    /// <summary>
    /// y component of the normal.
    /// </summary>
    public double B
    {
      get { return normal.y; }
      set { normal.y = value; }
    }

    /// <summary>
    /// z component of the normal.
    /// </summary>
    public double C
    {
      get { return normal.z; }
      set { normal.z = value; }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    /// <summary>
    /// The plane point nearest to zero.
    /// </summary>
    public Vector3 Point
    {
      get { return normal * d; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Plane(this);
    }

    public void CopyValuesFrom(Plane plane)
    {
      this.normal = new Vector3(plane.normal);
      this.d = plane.d;
    }

    /// <summary>
    /// Turns the plane around (normal and D negated); its points stay the same.
    /// </summary>
    public void Invert()
    {
      normal = -normal;
      d = -d;
    }

    /// <summary>
    /// Scales normal and D so that the normal gets unit length.
    /// </summary>
    public void Normalize()
    {
      double l = normal.Length;
      if (l > 0.0)
      {
        normal.Scale(1.0 / l);
        d /= l;
      }
    }

    /// <summary>
    /// True when both planes have near equal normals and offsets.
    /// </summary>
    public bool EqualsEx(Plane plane, double tolerance)
    {
      return plane != null && normal.NearEqual(plane.normal, tolerance) && Util.NearEqual(d, plane.d, tolerance);
    }

    /// <summary>
    /// Height of the plane above the point (x, y); NaN for a vertical plane.
    /// </summary>
    public double GetZHeightAt(double x, double y)
    {
      if (Util.NearZero(normal.z))
        return double.NaN;
      return (d - normal.x * x - normal.y * y) / normal.z;
    }

    public double GetZHeightAt(Vector2 point)
    {
      return GetZHeightAt(point.x, point.y);
    }

    /// <summary>
    /// Side of the plane the point lies on (Positive: the side the normal points to).
    /// </summary>
    public Util.PlaneSide GetPlaneSide(Vector3 point)
    {
      return GetSide(point);
    }

    /// <summary>
    /// Plumb foot of the point on the plane.
    /// </summary>
    public Vector3 Project(Vector3 point)
    {
      return ProjectPoint(point);
    }

    /// <summary>
    /// Where the line through p1 and p2 pierces the plane; null when parallel.
    /// </summary>
    public Vector3 Intersection(Vector3 p1, Vector3 p2)
    {
      return IntersectLine(p1, p2);
    }

    /// <summary>
    /// Where the ray meets the plane: LambdaA is the ray parameter, Intersection3 the point.
    /// Not intersecting when parallel or behind the ray's origin.
    /// </summary>
    public IntersectionResult Intersection(Ray ray)
    {
      double den = normal.DotProduct(ray.direction);
      if (Math.Abs(den) < Util.Epsilon8)
        return new IntersectionResult();
      double t = (d - normal.DotProduct(ray.origin)) / den;
      if (t < 0.0)
        return new IntersectionResult();
      return new IntersectionResult(ray.GetPoint(t), t, 0.0);
    }

    /// <summary>
    /// Intersection line of the two planes (IntersectionLine); not intersecting when parallel.
    /// </summary>
    public IntersectionResult Intersection(Plane plane)
    {
      Line3 line = IntersectPlane(plane);
      if (line == null)
        return new IntersectionResult();
      return new IntersectionResult(line);
    }

    public Vector3 GetPointInPlane()
    {
      return this.Point;
    }

    /// <summary>
    /// Signed distance of the point, positive on the side the normal points to.
    /// </summary>
    public double GetDistance(Vector3 point)
    {
      return normal.DotProduct(point) - d;
    }

    /// <summary>
    /// True when the box from min to max lies wholly in the plane's half space (the side
    /// against the normal, Util.PlaneSide.Inside; corners on the plane count).
    /// </summary>
    public bool EnclosesBounds(Vector3 min, Vector3 max)
    {
      foreach (Vector3 corner in BoxCorners(min, max))
        if (GetSide(corner) == Util.PlaneSide.Positive)
          return false;
      return true;
    }

    /// <summary>
    /// True when the plane cuts the box from min to max: corners lie on both sides.
    /// </summary>
    public bool IntersectsBounds(Vector3 min, Vector3 max)
    {
      bool inside = false, outside = false;
      foreach (Vector3 corner in BoxCorners(min, max))
      {
        Util.PlaneSide side = GetSide(corner);
        inside |= side == Util.PlaneSide.Inside;
        outside |= side == Util.PlaneSide.Positive;
      }
      return inside && outside;
    }

    static Vector3[] BoxCorners(Vector3 min, Vector3 max)
    {
      return new Vector3[]
      {
        new Vector3(min.x, min.y, min.z), new Vector3(max.x, min.y, min.z),
        new Vector3(min.x, max.y, min.z), new Vector3(max.x, max.y, min.z),
        new Vector3(min.x, min.y, max.z), new Vector3(max.x, min.y, max.z),
        new Vector3(min.x, max.y, max.z), new Vector3(max.x, max.y, max.z),
      };
    }

    public Util.PlaneSide GetSide(Vector3 point)
    {
      double dist = GetDistance(point);
      if (Util.NearZero(dist))
        return Util.PlaneSide.On;
      return dist > 0.0 ? Util.PlaneSide.Positive : Util.PlaneSide.Inside;
    }

    /// <summary>
    /// Plumb foot of the point on the plane.
    /// </summary>
    public Vector3 ProjectPoint(Vector3 point)
    {
      return point - normal * GetDistance(point);
    }

    /// <summary>
    /// Where the line through p1 and p2 pierces the plane; null when parallel.
    /// </summary>
    public Vector3 IntersectLine(Vector3 p1, Vector3 p2)
    {
      return Vector3.IntersectionLinePlane(p1, p2, this.Point, normal);
    }

    /// <summary>
    /// Intersection line of two planes; null when they are parallel.
    /// </summary>
    public Line3 IntersectPlane(Plane plane)
    {
      Vector3 dir = normal.CrossProduct(plane.normal);
      double l2 = dir.LengthSquared;
      if (l2 < Util.Epsilon8 * Util.Epsilon8)
        return null;
      // Point on both planes: (d1 n2 x dir + d2 dir x n1) / |dir|^2.
      Vector3 p = (plane.normal.CrossProduct(dir) * d + dir.CrossProduct(normal) * plane.d) / l2;
      dir.Normalize();
      return new Line3(p, p + dir);
    }

    /// <summary>
    /// Local frame of the plane: origin at Point, z axis = normal, x axis horizontal
    /// (world x for a horizontal plane), y = z x x.
    /// </summary>
    public Matrix4 CreateMatrix()
    {
      Vector3 z = Vector3.Normalize(normal);
      Vector3 x = Vector3.unitZ.CrossProduct(z);
      if (x.Length < Util.Epsilon8)
        x = z.z > 0.0 ? Vector3.unitX : Vector3.negativeUnitX;
      else
        x.Normalize();
      Vector3 y = z.CrossProduct(x);
      return new Matrix4(x, y, z, this.Point);
    }

    /// <summary>
    /// Maps world points into the plane's local frame (the plane becomes the xy plane).
    /// </summary>
    public Matrix4 CreateInverseMatrix()
    {
      return Matrix4.Invert(CreateMatrix());
    }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "Plane n={0} d={1}", normal, d);
    }

    #endregion // METHODS
  }
}
