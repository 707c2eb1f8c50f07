using System;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Geo2D
{
  /// <summary>
  /// Polygon class: members its callers use besides the main file.
  /// </summary>
  public partial class Poly2
  {
    /// <summary>
    /// Projection of a 3D polygon along the axis (the two other coordinates stay).
    /// </summary>
    public Poly2(IGeo3D geometry, Util.AxisType axis)
    {
      Poly3 poly = geometry as Poly3;
      if (poly == null)
        throw new BaseArgumentException("Only polygons can be projected.", "geometry");

      this.points = new Vector2List(poly.PointCount);
      foreach (Vector3 p in poly.Points)
      {
        Vector2 v = new Vector2(p, axis);
        v.Tag = p.Tag;
        this.points.Add(v);
      }
      this.closed = poly.Closed;
    }

    /// <summary>
    /// The first point (null for an empty polygon).
    /// </summary>
    public Vector2 FirstPoint
    {
      get { return points.Count > 0 ? points[0] : null; }
    }

    /// <summary>
    /// The last point (null for an empty polygon).
    /// </summary>
    public Vector2 LastPoint
    {
      get { return points.Count > 0 ? points[points.Count - 1] : null; }
    }

    /// <summary>
    /// Inserts the point (the object itself) at the index.
    /// </summary>
    public void InsertPoint(int index, Vector2 point)
    {
      if (point == null)
        throw new BaseArgumentNullException("point");
      this.points.Insert(index, point);
    }

    /// <summary>
    /// True when every point of this polygon lies inside the given one (see
    /// IsPointInside(Vector2, bool, bool) for the flags).
    /// </summary>
    public bool IsInside(Poly2 poly, bool polyPointsAreInside, bool pointsOnLineSegmentsAreInside)
    {
      if (poly == null)
        return false;
      foreach (Vector2 point in this.points)
        if (!poly.IsPointInside(point, polyPointsAreInside, pointsOnLineSegmentsAreInside))
          return false;
      return true;
    }

    /// <summary>
    /// True when an edge of this polygon crosses an edge of the other one (touching at edge
    /// ends within EpsilonPhi does not count).
    /// </summary>
    public bool IsIntersecting(Poly2 poly)
    {
      if (poly == null)
        return false;

      foreach (Line2 l1 in this.GetEdges())
        foreach (Line2 l2 in poly.GetEdges())
        {
          IntersectionResult ir = l1.Intersection(l2);
          if (ir.IsIntersecting
              && ir.LambdaA > Poly2.EpsilonPhi && ir.LambdaA < 1 - Poly2.EpsilonPhi
              && ir.LambdaB > Poly2.EpsilonPhi && ir.LambdaB < 1 - Poly2.EpsilonPhi)
            return true;
        }
      return false;
    }

    /// <summary>
    /// Get the convex hull around a set of points (monotone chain), closed and counter
    /// clockwise; collinear points on the hull are left out.
    /// </summary>
    public static Poly2 ConvexHull(Vector2List points)
    {
      if (points == null)
        throw new BaseArgumentNullException("points");

      List<Vector2> sorted = new List<Vector2>(points);
      sorted.Sort(delegate(Vector2 a, Vector2 b)
      {
        int c = a.x.CompareTo(b.x);
        return c != 0 ? c : a.y.CompareTo(b.y);
      });

      Vector2[] hull = new Vector2[2 * sorted.Count];
      int k = 0;
      for (int i = 0; i < sorted.Count; i++)
      {
        while (k >= 2 && (hull[k - 1] - hull[k - 2]).CrossProduct(sorted[i] - hull[k - 2]) <= 0.0)
          k--;
        hull[k++] = sorted[i];
      }
      for (int i = sorted.Count - 2, t = k + 1; i >= 0; i--)
      {
        while (k >= t && (hull[k - 1] - hull[k - 2]).CrossProduct(sorted[i] - hull[k - 2]) <= 0.0)
          k--;
        hull[k++] = sorted[i];
      }

      Poly2 pRes = new Poly2(Math.Max(k - 1, 0), true);
      for (int i = 0; i < k - 1; i++)
        pRes.points.Add(new Vector2(hull[i]));
      if (sorted.Count == 1)
        pRes.points.Add(new Vector2(sorted[0]));
      return pRes;
    }

    /// <summary>
    /// Mirrors every point at the axis. The winding turns over; callers that need the old one
    /// call Revert afterwards.
    /// </summary>
    public void Mirror(Line2 axis)
    {
      foreach (Vector2 p in this.points)
      {
        Vector2 foot = axis.PerpendicularPoint(p);
        p.x = 2.0 * foot.x - p.x;
        p.y = 2.0 * foot.y - p.y;
      }
    }
  }
}
