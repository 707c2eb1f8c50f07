using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Axis parallel elliptic (or circular) 2D arc, running counter clockwise from StartAngle over
  /// SweepAngle (angles of the ellipse parameter, radians, 0 on the positive x axis).
  /// </summary>
  [Serializable]
  public class Arc2 : Ellipse2
  {
    #region FIELDS

    double startAngle;
    double sweepAngle;

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// Circular arc about the origin.
    /// </summary>
    public Arc2(double radius, double startAngle, double sweepAngle)
      : base(new Vector2(), radius, radius)
    {
      this.startAngle = startAngle;
      this.sweepAngle = sweepAngle;
    }

    /// <summary>
    /// Arc of the ellipse about center running counter clockwise from the direction of
    /// startPoint to the direction of endPoint.
    /// </summary>
    public Arc2(Vector2 center, double radiusX, double radiusY, Vector2 startPoint, Vector2 endPoint)
      : base(center, radiusX, radiusY)
    {
      this.startAngle = GetParameter(startPoint);
      double sweep = Util.NormalizeAngle(GetParameter(endPoint) - this.startAngle);
      this.sweepAngle = Util.NearZero(sweep) ? 2.0 * Math.PI : sweep;
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public double StartAngle
    {
      get { return startAngle; }
      set { startAngle = value; }
    }

    public double SweepAngle
    {
      get { return sweepAngle; }
      set { sweepAngle = value; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public override object Clone()
    {
      return new Arc2(RadiusX, startAngle, sweepAngle) { Center = new Vector2(Center), RadiusY = RadiusY };
    }

    /// <summary>
    /// Ellipse parameter of the direction from the center to point.
    /// </summary>
    double GetParameter(Vector2 point)
    {
      double dx = RadiusX != 0.0 ? (point.x - Center.x) / RadiusX : 0.0;
      double dy = RadiusY != 0.0 ? (point.y - Center.y) / RadiusY : 0.0;
      return Math.Atan2(dy, dx);
    }

    /// <summary>
    /// Polygon along the arc from its start to its end point, about one segment per 10 degrees;
    /// closed makes it a closed polygon (the chord closes it).
    /// </summary>
    public Poly2 Discretize(bool closed)
    {
      int segments = Math.Max(1, (int)Math.Ceiling(Math.Abs(sweepAngle) / (2.0 * Math.PI) * DefaultSegments));
      Poly2 poly = new Poly2(segments + 1, closed);
      for (int i = 0; i <= segments; i++)
      {
        double t = startAngle + sweepAngle * i / segments;
        poly.Points.Add(new Vector2(Center.x + RadiusX * Math.Cos(t), Center.y + RadiusY * Math.Sin(t)));
      }
      return poly;
    }

    #endregion // METHODS
  }
}
