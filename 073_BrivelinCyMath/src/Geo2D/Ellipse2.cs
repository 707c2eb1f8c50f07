using System;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Axis parallel 2D ellipse.
  /// </summary>
  [Serializable]
  public class Ellipse2 : ICloneable
  {
    /// <summary>
    /// Segments of the outline in Discretize().
    /// </summary>
    public const int DefaultSegments = 36;

    #region FIELDS

    Vector2 center;
    double radiusX;
    double radiusY;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Ellipse2(Vector2 center, double radiusX, double radiusY)
    {
      this.center = new Vector2(center);
      this.radiusX = radiusX;
      this.radiusY = radiusY;
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Vector2 Center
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

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Ellipse2(center, radiusX, radiusY);
    }

    /// <summary>
    /// Counter clockwise polygon of the outline with the given number of segments, starting on
    /// the positive x axis.
    /// </summary>
    public Poly2 Discretize(int segments, bool closed)
    {
      Poly2 poly = new Poly2(segments, closed);
      for (int i = 0; i < segments; i++)
      {
        double t = 2.0 * Math.PI * i / segments;
        poly.Points.Add(new Vector2(center.x + radiusX * Math.Cos(t), center.y + radiusY * Math.Sin(t)));
      }
      return poly;
    }

    /// <summary>
    /// Closed polygon of the outline with the given number of segments.
    /// </summary>
    public Poly2 Discretize(int segments)
    {
      return this.Discretize(segments, true);
    }

    /// <summary>
    /// Closed polygon of the outline (DefaultSegments segments).
    /// </summary>
    public Poly2 Discretize()
    {
      return this.Discretize(DefaultSegments, true);
    }

    /// <summary>
    /// Corners of the bounding box: left top and right bottom (y pointing up). Null arguments
    /// get new vectors.
    /// </summary>
    public void GetCorners(ref Vector2 leftTop, ref Vector2 rightBottom)
    {
      if (leftTop == null)
        leftTop = new Vector2();
      if (rightBottom == null)
        rightBottom = new Vector2();
      leftTop.Set(center.x - radiusX, center.y + radiusY);
      rightBottom.Set(center.x + radiusX, center.y - radiusY);
    }

    #endregion // METHODS
  }
}
