using System;
using System.Collections.Generic;

using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.HiddenLine
{
  /// <summary>
  /// Hidden line removal for triangles given in view coordinates: x and y on the drawing, z
  /// towards the viewer (a point of larger z hides one behind it). The edges marked on
  /// AddTriangle are cut where the drawing of any triangle edge crosses them; every piece that
  /// lies behind a triangle covering it is dropped, the others come out of Compute as 2D lines.
  /// </summary>
  public class HiddenLine
  {
    #region FIELDS

    readonly double tolerance;
    readonly List<Vector3[]> triangles = new List<Vector3[]>();
    readonly List<BBox2> boxes = new List<BBox2>();
    readonly List<Vector3[]> edges = new List<Vector3[]>();

    #endregion // FIELDS

    #region CONSTRUCTORS

    /// <summary>
    /// The unit is the smallest distance told apart (Millimeter: 0.001).
    /// </summary>
    public HiddenLine(eUnitOfMeasurement unit)
    {
      this.tolerance = 0.001;
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Adds a triangle; edge1 to edge3 tell whether its edges p1-p2, p2-p3, p3-p1 are drawn (an
    /// edge already added is not added twice). A transparent triangle hides nothing. False for a
    /// triangle whose corners lie on one line, which is not added.
    /// </summary>
    public bool AddTriangle(Vector3 p1, Vector3 p2, Vector3 p3, bool edge1, bool edge2, bool edge3, bool transparent, object tag)
    {
      if ((p2 - p1).CrossProduct(p3 - p1).Length <= tolerance * tolerance)
        return false;

      Vector3[] corners = new Vector3[] { new Vector3(p1), new Vector3(p2), new Vector3(p3) };
      if (!transparent && Math.Abs(Cross2(corners[0], corners[1], corners[2])) > tolerance * tolerance)
      {
        triangles.Add(corners);
        BBox2 box = new BBox2();
        foreach (Vector3 c in corners)
          box.AddPoint(new Vector2(c.x, c.y));
        boxes.Add(box);
      }
      if (edge1)
        AddEdge(corners[0], corners[1]);
      if (edge2)
        AddEdge(corners[1], corners[2]);
      if (edge3)
        AddEdge(corners[2], corners[0]);
      return true;
    }

    /// <summary>
    /// The visible pieces of the edges as open two point polygons in the drawing's x and y.
    /// </summary>
    public Poly2List Compute()
    {
      Poly2List result = new Poly2List();
      foreach (Vector3[] edge in edges)
      {
        List<double> cuts = GetCuts(edge[0], edge[1]);
        double start = -1.0;
        for (int i = 0; i + 1 < cuts.Count; i++)
        {
          double t0 = cuts[i], t1 = cuts[i + 1];
          bool visible = !IsHidden(Lerp(edge[0], edge[1], 0.5 * (t0 + t1)));
          if (visible && start < 0.0)
            start = t0;
          if (!visible && start >= 0.0)
          {
            result.Add(Piece(edge, start, t0));
            start = -1.0;
          }
        }
        if (start >= 0.0)
          result.Add(Piece(edge, start, 1.0));
      }
      return result;
    }

    void AddEdge(Vector3 a, Vector3 b)
    {
      foreach (Vector3[] e in edges)
      {
        if ((e[0].NearEqual(a, tolerance) && e[1].NearEqual(b, tolerance))
            || (e[0].NearEqual(b, tolerance) && e[1].NearEqual(a, tolerance)))
          return;
      }
      edges.Add(new Vector3[] { a, b });
    }

    /// <summary>
    /// Sorted parameters along a-b (0 and 1 included) where the drawing of a triangle edge
    /// crosses the drawing of a-b, pieces shorter than the tolerance merged.
    /// </summary>
    List<double> GetCuts(Vector3 a, Vector3 b)
    {
      List<double> cuts = new List<double>();
      cuts.Add(0.0);
      cuts.Add(1.0);
      double dx = b.x - a.x, dy = b.y - a.y;
      double length = Math.Sqrt(dx * dx + dy * dy);
      if (length <= tolerance)
        return cuts;

      BBox2 edgeBox = new BBox2();
      edgeBox.AddPoint(new Vector2(a.x, a.y));
      edgeBox.AddPoint(new Vector2(b.x, b.y));
      for (int i = 0; i < triangles.Count; i++)
      {
        if (!Overlap(edgeBox, boxes[i]))
          continue;
        Vector3[] t = triangles[i];
        for (int k = 0; k < 3; k++)
        {
          Vector3 c = t[k], d = t[(k + 1) % 3];
          double ex = d.x - c.x, ey = d.y - c.y;
          double den = dx * ey - dy * ex;
          if (Math.Abs(den) <= 1e-12)
            continue;
          double s = ((c.x - a.x) * ey - (c.y - a.y) * ex) / den;
          double u = ((c.x - a.x) * dy - (c.y - a.y) * dx) / den;
          if (s > 0.0 && s < 1.0 && u >= 0.0 && u <= 1.0)
            cuts.Add(s);
        }
      }
      cuts.Sort();

      List<double> merged = new List<double>();
      foreach (double s in cuts)
      {
        if (merged.Count == 0 || (s - merged[merged.Count - 1]) * length > tolerance)
          merged.Add(s);
      }
      merged[merged.Count - 1] = 1.0;
      return merged;
    }

    /// <summary>
    /// True when a triangle covers the point in the drawing and lies nearer to the viewer there.
    /// </summary>
    bool IsHidden(Vector3 p)
    {
      for (int i = 0; i < triangles.Count; i++)
      {
        BBox2 box = boxes[i];
        if (p.x < box.min.x || p.x > box.max.x || p.y < box.min.y || p.y > box.max.y)
          continue;
        Vector3[] t = triangles[i];
        double area = Cross2(t[0], t[1], t[2]);
        double w0 = Cross2(t[1], t[2], p) / area;
        double w1 = Cross2(t[2], t[0], p) / area;
        double w2 = 1.0 - w0 - w1;
        double margin = 1e-9;
        if (w0 <= margin || w1 <= margin || w2 <= margin)
          continue;
        double z = w0 * t[0].z + w1 * t[1].z + w2 * t[2].z;
        if (z > p.z + tolerance)
          return true;
      }
      return false;
    }

    Poly2 Piece(Vector3[] edge, double t0, double t1)
    {
      Vector3 a = Lerp(edge[0], edge[1], t0);
      Vector3 b = Lerp(edge[0], edge[1], t1);
      Poly2 poly = new Poly2(2, false);
      poly.Points.Add(new Vector2(a.x, a.y));
      poly.Points.Add(new Vector2(b.x, b.y));
      return poly;
    }

    static Vector3 Lerp(Vector3 a, Vector3 b, double t)
    {
      return new Vector3(a.x + (b.x - a.x) * t, a.y + (b.y - a.y) * t, a.z + (b.z - a.z) * t);
    }

    /// <summary>
    /// Twice the signed area of the triangle a, b, c in the drawing (x and y).
    /// </summary>
    static double Cross2(Vector3 a, Vector3 b, Vector3 c)
    {
      return (b.x - a.x) * (c.y - a.y) - (b.y - a.y) * (c.x - a.x);
    }

    static bool Overlap(BBox2 a, BBox2 b)
    {
      return a.min.x <= b.max.x && b.min.x <= a.max.x && a.min.y <= b.max.y && b.min.y <= a.max.y;
    }

    #endregion // METHODS
  }
}
