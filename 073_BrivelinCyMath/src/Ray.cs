using System;
using System.Globalization;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Half line from origin in direction, usable up to length (unbounded by default).
  /// </summary>
  [Serializable]
  public class Ray : ICloneable
  {
    #region FIELDS

    public Vector3 origin;
    public Vector3 direction;
    public double length = double.MaxValue;

    object tag;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Ray from zero along the z axis.
    /// </summary>
    public Ray()
    {
      this.origin = new Vector3();
      this.direction = new Vector3(0.0, 0.0, 1.0);
    }

    public Ray(Vector3 origin, Vector3 direction)
    {
      this.origin = new Vector3(origin);
      this.direction = new Vector3(direction);
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Ray(Ray ray)
    {
      this.origin = new Vector3(ray.origin);
      this.direction = new Vector3(ray.direction);
      this.length = ray.length;
      this.tag = ray.tag;
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Vector3 Org
    {
      get { return origin; }
      set { origin = value; }
    }

    public Vector3 Dir
    {
      get { return direction; }
      set { direction = value; }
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
      return new Ray(this);
    }

    /// <summary>
    /// Point at parameter t (origin + t * direction).
    /// </summary>
    public Vector3 GetPoint(double t)
    {
      return origin + direction * t;
    }

    /// <summary>
    /// Closest approach of the ray to the line a-b (its segment, or the infinite line when
    /// infinite). The nearest points go into pointOnRay and pointOnLine; the result is the ray
    /// parameter of pointOnRay, or -1 when that lies behind the origin, beyond length, or the
    /// two are parallel.
    /// </summary>
    public double IntersectsLine(Vector3 a, Vector3 b, bool infinite, Vector3 pointOnRay, Vector3 pointOnLine)
    {
      Vector3 u = direction;
      Vector3 v = b - a;
      Vector3 w = origin - a;
      double uu = u.DotProduct(u), uv = u.DotProduct(v), vv = v.DotProduct(v);
      double uw = u.DotProduct(w), vw = v.DotProduct(w);
      double den = uu * vv - uv * uv;
      if (uu <= 0.0 || vv <= 0.0 || den <= Util.Epsilon8 * uu * vv)
        return -1.0;

      double s = (uv * vw - vv * uw) / den;
      double t = (uu * vw - uv * uw) / den;
      if (!infinite && (t < 0.0 || t > 1.0))
      {
        t = Math.Max(0.0, Math.Min(1.0, t));
        s = (a + v * t - origin).DotProduct(u) / uu;
      }
      if (s < 0.0 || s * Math.Sqrt(uu) > length)
        return -1.0;

      if (pointOnRay != null)
        pointOnRay.CopyValuesFrom(origin + u * s);
      if (pointOnLine != null)
        pointOnLine.CopyValuesFrom(a + v * t);
      return s;
    }

    /// <summary>
    /// Where the ray's line meets the plane: Distance is the ray parameter (negative behind the
    /// origin), Intersection3 the point. Not intersecting when parallel.
    /// </summary>
    public IntersectionResult IntersectsPlane(Plane plane)
    {
      double den = plane.Normal.DotProduct(direction);
      if (Math.Abs(den) < Util.Epsilon8)
        return new IntersectionResult();
      double t = (plane.D - plane.Normal.DotProduct(origin)) / den;
      return new IntersectionResult(GetPoint(t), t, 0.0);
    }

    public override string ToString()
    {
      return string.Format(CultureInfo.InvariantCulture, "Ray {0} -> {1}", origin, direction);
    }

    #endregion // METHODS

    #region OPERATORS

    /// <summary>
    /// The ray transformed by the matrix.
    /// </summary>
    public static Ray operator *(Ray ray, Matrix4 matrix)
    {
      Ray r = new Ray(matrix.MultPoint(ray.origin), matrix.MultVector(ray.direction));
      r.length = ray.length;
      r.tag = ray.tag;
      return r;
    }

    #endregion // OPERATORS
  }
}
