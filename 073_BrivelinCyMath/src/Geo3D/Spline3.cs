using System;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyMath.Geo3D
{
  /// <summary>
  /// Uniform cubic B-spline given by its control points. An open spline starts at the first and
  /// ends at the last control point; a closed one (control polygon closed) runs round periodically.
  /// </summary>
  [Serializable]
  public class Spline3 : ICloneable
  {
    /// <summary>
    /// Segments of one span (between two knots) in Discretize().
    /// </summary>
    public const int SegmentsPerSpan = 8;

    #region FIELDS

    Poly3 controlPoints;

    #endregion // FIELDS

    #region CONSTRUCTORS

    public Spline3(Poly3 controlPoints)
    {
      this.controlPoints = new Poly3(controlPoints);
    }

    /// <summary>
    /// Copy ctor.
    /// </summary>
    public Spline3(Spline3 spline)
    {
      this.controlPoints = new Poly3(spline.controlPoints);
    }

    #endregion // CONSTRUCTORS

    #region PROPERTIES

    public Poly3 ControlPoints
    {
      get { return controlPoints; }
    }

    #endregion // PROPERTIES

    #region METHODS

    public virtual object Clone()
    {
      return new Spline3(this);
    }

    public void CopyValuesFrom(Spline3 source)
    {
      controlPoints = new Poly3(source.controlPoints);
    }

    public void Translate(Vector3 offset)
    {
      controlPoints.Translate(offset);
    }

    /// <summary>
    /// Polygon approximating the curve, SegmentsPerSpan points per span; with fewer than three
    /// control points the control polygon itself.
    /// </summary>
    public Poly3 Discretize()
    {
      Vector3List points = controlPoints.Points;
      int count = points.Count;
      bool closed = controlPoints.Closed;
      if (count < 3)
      {
        return new Poly3(controlPoints);
      }
      // An open spline repeats its end points so that the curve is clamped to them.
      Vector3List cps = new Vector3List();
      if (!closed)
      {
        cps.Add(points[0]);
        cps.Add(points[0]);
      }
      for (int i = 0; i < count; i++)
      {
        cps.Add(points[i]);
      }
      if (!closed)
      {
        cps.Add(points[count - 1]);
        cps.Add(points[count - 1]);
      }
      int n = cps.Count;
      int spans = closed ? n : n - 3;
      Poly3 poly = new Poly3(spans * SegmentsPerSpan + 1, closed);
      for (int s = 0; s < spans; s++)
      {
        Vector3 p0 = cps[s % n];
        Vector3 p1 = cps[(s + 1) % n];
        Vector3 p2 = cps[(s + 2) % n];
        Vector3 p3 = cps[(s + 3) % n];
        int last = (!closed && s == spans - 1) ? SegmentsPerSpan : SegmentsPerSpan - 1;
        for (int j = 0; j <= last; j++)
        {
          double t = (double)j / SegmentsPerSpan;
          double t2 = t * t;
          double t3 = t2 * t;
          double b0 = (1.0 - 3.0 * t + 3.0 * t2 - t3) / 6.0;
          double b1 = (4.0 - 6.0 * t2 + 3.0 * t3) / 6.0;
          double b2 = (1.0 + 3.0 * t + 3.0 * t2 - 3.0 * t3) / 6.0;
          double b3 = t3 / 6.0;
          poly.Points.Add(p0 * b0 + p1 * b1 + p2 * b2 + p3 * b3);
        }
      }
      return poly;
    }

    #endregion // METHODS
  }
}
