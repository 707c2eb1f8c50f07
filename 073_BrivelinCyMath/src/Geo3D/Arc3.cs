using System;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Elliptic (or circular) arc in the plane through Center with the given Normal, running
  /// counter clockwise about the normal from StartPoint to EndPoint.
  /// </summary>
  [Serializable]
  public class Arc3 : Ellipse3
  {
    #region FIELDS

    Vector3 startPoint;
    Vector3 endPoint;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Arc3(Vector3 center, double radiusX, double radiusY, Vector3 startPoint, Vector3 endPoint, Vector3 normal)
      : base(center, radiusX, radiusY, normal)
    {
      this.startPoint = new Vector3(startPoint);
      this.endPoint = new Vector3(endPoint);
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Arc3(Arc3 arc)
      : base(arc)
    {
      this.startPoint = new Vector3(arc.startPoint);
      this.endPoint = new Vector3(arc.endPoint);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Vector3 StartPoint
    {
      get { return startPoint; }
      set { startPoint = value; }
    }

    public Vector3 EndPoint
    {
      get { return endPoint; }
      set { endPoint = value; }
    }

    /// <summary>
    /// Swept angle from start to end, in (0, 2*PI].
    /// </summary>
    public double SweepAngle
    {
      get
      {
        double sweep = Util.NormalizeAngle(GetParameter(endPoint) - GetParameter(startPoint));
        return Util.NearZero(sweep) ? 2.0 * Math.PI : sweep;
      }
    }

    #endregion // PROPERTIES

    #region METHODS

    public override object Clone()
    {
      return new Arc3(this);
    }

    public void CopyValuesFrom(Arc3 source)
    {
      base.CopyValuesFrom(source);
      startPoint = new Vector3(source.startPoint);
      endPoint = new Vector3(source.endPoint);
    }

    public new void Translate(Vector3 offset)
    {
      base.Translate(offset);
      startPoint.Translate(offset);
      endPoint.Translate(offset);
    }

    /// <summary>
    /// Polygon along the arc, about one segment per 10 degrees; closed makes it a closed
    /// polygon (the chord closes it).
    /// </summary>
    public Poly3 Discretize(bool closed)
    {
      double sweep = SweepAngle;
      int segments = Math.Max(1, (int)Math.Ceiling(sweep / (2.0 * Math.PI) * DefaultSegments));
      return this.Discretize(closed, segments);
    }

    /// <summary>
    /// Polygon along the arc with the given number of segments.
    /// </summary>
    public Poly3 Discretize(bool closed, int segments)
    {
      return Discretize(GetParameter(startPoint), SweepAngle, Math.Max(1, segments), closed);
    }

    #endregion // METHODS
  }
}
