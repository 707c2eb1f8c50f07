using System;
using System.Globalization;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Plane given by a point and a normal.
  /// </summary>
  [Serializable]
  public class PlanePN : ICloneable
  {
    #region FIELDS

    Vector3 point;
    Vector3 normal;
    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// The xy plane.
    /// </summary>
    public PlanePN()
    {
      this.point = new Vector3();
      this.normal = new Vector3(0.0, 0.0, 1.0);
    }

    public PlanePN(Vector3 point, Vector3 normal)
    {
      this.point = new Vector3(point);
      this.normal = Vector3.Normalize(normal);
    }

    public PlanePN(Vector3 point, Vector3 normal, object tag)
      : this(point, normal)
    {
      this.tag = tag;
    }

    public PlanePN(double px, double py, double pz, double nx, double ny, double nz)
      : this(new Vector3(px, py, pz), new Vector3(nx, ny, nz))
    {
    }

    public PlanePN(PlanePN plane)
    {
      this.point = new Vector3(plane.point);
      this.normal = new Vector3(plane.normal);
      this.tag = plane.tag;
    }

    public PlanePN(Plane plane)
    {
      this.point = plane.Point;
      this.normal = new Vector3(plane.Normal);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Vector3 Point
    {
      get { return point; }
      set { point = value; }
    }

    public Vector3 Normal
    {
      get { return normal; }
      set { normal = value; }
    }

    public object Tag
    {
      get { return tag; }
      set { tag = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new PlanePN(this);
    }

    /// <summary>
    /// Copy of the plane moved by distance along its normal.
    /// </summary>
    public static PlanePN CloneParallel(PlanePN plane, double distance)
    {
      PlanePN r = new PlanePN(plane);
      r.InParallelDisplace(distance);
      return r;
    }

    /// <summary>
    /// Signed distance of the point, positive on the side the normal points to.
    /// </summary>
    public double GetDistance(Vector3 p)
    {
      return Vector3.Normalize(normal).DotProduct(p - point);
    }

    /// <summary>
    /// Where the line through p1 and p2 pierces the plane; null when parallel.
    /// </summary>
    public Vector3 IntersectLine(Vector3 p1, Vector3 p2)
    {
      return Vector3.IntersectionLinePlane(p1, p2, point, normal);
    }

    /// <summary>
    /// Moves the plane by distance along its normal.
    /// </summary>
    public void InParallelDisplace(double distance)
    {
      point = point + Vector3.Normalize(normal) * distance;
    }

    /// <summary>
    /// Signed distance of the point, positive on the side the normal points to.
    /// </summary>
    public double DistanceToPoint(Vector3 p)
    {
      return GetDistance(p);
    }

    public double DistanceToPointAbs(Vector3 p)
    {
      return Math.Abs(GetDistance(p));
    }

    /// <summary>
    /// Where the line through p1 and p2 pierces the plane; null when parallel.
    /// </summary>
    public Vector3 Intersection(Vector3 p1, Vector3 p2)
    {
      return IntersectLine(p1, p2);
    }

    /// <summary>
    /// Pitch of a plane with the given normal against the horizontal (0 for a horizontal plane
    /// whose normal points up, PI/2 for a vertical one).
    /// </summary>
    public static double Pitch(Vector3 normal)
    {
      return Math.Atan2(Math.Sqrt(normal.x * normal.x + normal.y * normal.y), normal.z);
    }

    public Plane ToPlane()
    {
      return new Plane(normal, point);
    }

    /// <summary>
    /// Local frame of the plane: origin at Point, z axis = normal, x axis horizontal
    /// (world x for a horizontal plane), y = z x x.
    /// </summary>
    public Matrix34 CreateMatrix()
    {
      Vector3 z = Vector3.Normalize(normal);
      Vector3 x = Vector3.unitZ.CrossProduct(z);
      if (x.Length < Util.Epsilon8)
        x = z.z > 0.0 ? Vector3.unitX : Vector3.negativeUnitX;
      else
        x.Normalize();
      Vector3 y = z.CrossProduct(x);
      return new Matrix34(x, y, z, point);
    }

    /// <summary>
    /// Maps world points into the plane's local frame (the plane becomes the xy plane).
    /// </summary>
    public Matrix34 CreateInverseMatrix()
    {
      return Matrix34.Invert(CreateMatrix());
    }

    /// <summary>
    /// Maps world points into the local frame of the plane through origin with the normal.
    /// </summary>
    public static Matrix34 CreateInverseMatrix(Vector3 origin, Vector3 normal)
    {
      return new PlanePN(origin, normal).CreateInverseMatrix();
    }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "PlanePN p={0} n={1}", point, normal);
    }

    #endregion // METHODS

    #region OPERATORS

    /// <summary>
    /// The plane transformed by the matrix.
    /// </summary>
    public static PlanePN operator *(PlanePN plane, Matrix34 matrix)
    {
      PlanePN r = new PlanePN(matrix.MultPoint(plane.point), matrix.MultNormal(plane.normal));
      r.tag = plane.tag;
      return r;
    }

    #endregion // OPERATORS
  }
}
