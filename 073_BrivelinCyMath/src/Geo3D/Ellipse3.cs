using System;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Ellipse in the plane through Center with the given Normal. RadiusX runs along the plane's
  /// horizontal axis (see Plane.CreateMatrix), turned by Angle around the normal.
  /// </summary>
  [Serializable]
  public class Ellipse3 : ICloneable
  {
    /// <summary>
    /// Segments of a full turn in Discretize().
    /// </summary>
    public const int DefaultSegments = 36;

    #region FIELDS

    Vector3 center;
    double radiusX;
    double radiusY;
    Vector3 normal;
    double angle;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Ellipse3(Vector3 center, double radiusX, double radiusY, Vector3 normal)
      : this(center, radiusX, radiusY, normal, 0.0)
    {
    }

    public Ellipse3(Vector3 center, double radiusX, double radiusY, Vector3 normal, double angle)
    {
      this.center = new Vector3(center);
      this.radiusX = radiusX;
      this.radiusY = radiusY;
      this.normal = Vector3.Normalize(normal);
      this.angle = angle;
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Ellipse3(Ellipse3 ellipse)
      : this(ellipse.center, ellipse.radiusX, ellipse.radiusY, ellipse.normal, ellipse.angle)
    {
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Vector3 Center
    {
      get { return center; }
      set { center = value; }
    }

    public double RadiusX
    {
      get { return radiusX; }
      set { radiusX = value; }
    }

    public double RadiusY
    {
      get { return radiusY; }
      set { radiusY = value; }
    }

    public Vector3 Normal
    {
      get { return normal; }
      set { normal = value; }
    }

    /// <summary>
    /// Turn of the x radius around the normal (radians).
    /// </summary>
    public double Angle
    {
      get { return angle; }
      set { angle = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Ellipse3(this);
    }

    public void CopyValuesFrom(Ellipse3 source)
    {
      center = new Vector3(source.center);
      radiusX = source.radiusX;
      radiusY = source.radiusY;
      normal = new Vector3(source.normal);
      angle = source.angle;
    }

    public void Translate(Vector3 offset)
    {
      center.Translate(offset);
    }

    /// <summary>
    /// Local frame: origin at the center, x along RadiusX, z along the normal.
    /// </summary>
    protected Matrix4 GetFrame()
    {
      Matrix4 frame = new Plane(normal, center).CreateMatrix();
      frame.Origin = center;
      return Matrix4.RotationZ(-angle) * frame;
    }

    /// <summary>
    /// Point at the parameter angle t (radians, counter clockwise about the normal).
    /// </summary>
    public Vector3 GetPoint(double t)
    {
      return GetFrame().MultPoint(radiusX * Math.Cos(t), radiusY * Math.Sin(t), 0.0);
    }

    /// <summary>
    /// Parameter angle of the point (projected into the ellipse's plane).
    /// </summary>
    public double GetParameter(Vector3 point)
    {
      Vector3 local = Matrix4.Invert(GetFrame()).MultPoint(point);
      return Math.Atan2(local.y / radiusY, local.x / radiusX);
    }

    /// <summary>
    /// Points from parameter t0 over the sweep, segments + 1 of them.
    /// </summary>
    protected Poly3 Discretize(double t0, double sweep, int segments, bool closed)
    {
      Poly3 poly = new Poly3(segments + 1, closed);
      Matrix4 frame = GetFrame();
      for (int i = 0; i <= segments; i++)
      {
        double t = t0 + sweep * i / segments;
        poly.Points.Add(frame.MultPoint(radiusX * Math.Cos(t), radiusY * Math.Sin(t), 0.0));
      }
      return poly;
    }

    /// <summary>
    /// Closed polygon of the whole outline with the given number of segments.
    /// </summary>
    public Poly3 Discretize(int segments, bool closed)
    {
      Poly3 poly = Discretize(0.0, 2.0 * Math.PI, segments, closed);
      // The last point repeats the first one.
      poly.Points.RemoveAt(poly.Points.Count - 1);
      return poly;
    }

    /// <summary>
    /// Closed polygon of the whole outline (DefaultSegments segments).
    /// </summary>
    public Poly3 Discretize()
    {
      return this.Discretize(DefaultSegments, true);
    }

    public Poly3 DiscretizeOld()
    {
      return this.Discretize();
    }

    #endregion // METHODS
  }
}
