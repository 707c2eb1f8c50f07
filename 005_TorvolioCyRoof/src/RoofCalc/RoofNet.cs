using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace RoofCalc
{
  /// <summary>
  /// The roof computation. Every section contributes an eaves line (its base line, the wall) and
  /// one plane per crease, rising away from the wall into the building at the crease's pitch from
  /// its position (distance from the wall, height). The roof is the lower envelope of these
  /// planes over the outline formed by the eaves lines moved outward by the overhangs: each plane
  /// covers the part of the outline where it is the lowest one. Vertical planes (verges) bound the
  /// outline but carry no surface. For a convex outline this is the hipped roof of the sections.
  /// Of a concave outline each plane holds only between the lines where its section's first plane
  /// meets those of the sections before and after it (below them at an outer corner, a hip; above
  /// them at an inner corner, a valley), so the planes of one wing do not reach under the next.
  /// </summary>
  public sealed class RoofNet
  {
    private const double Eps = 1E-07;

    public sealed class Plane
    {
      public int Section;
      public int Index;
      public double Distance;
      public double Height;
      public double Pitch;
      public double Overhang;
      public object Key;
      // z = A*x + B*y + C over the plan
      public double A, B, C;
      public bool Vertical;
      public readonly List<List<double[]>> Surfaces = new List<List<double[]>>();
      public readonly List<List<int>> EdgeTypes = new List<List<int>>();
    }

    private sealed class Section
    {
      public double X1, Y1, X2, Y2;
      public readonly List<Plane> Planes = new List<Plane>();
      // inward unit normal
      public double Nx, Ny;
      // the outline line: Nx*x + Ny*y = Offset
      public double Offset;
      public bool IsVerge;
      // the plane nearest the wall
      public Plane First;
    }

    private readonly List<Section> mSections = new List<Section>();
    private List<double[]> mOutline;

    public void Clear()
    {
      mSections.Clear();
      mOutline = null;
    }

    public int AddSection(double x1, double y1, double x2, double y2)
    {
      Section section = new Section();
      section.X1 = x1;
      section.Y1 = y1;
      section.X2 = x2;
      section.Y2 = y2;
      mSections.Add(section);
      return mSections.Count - 1;
    }

    public void AddPlane(int section, double distance, double height, double pitch, double overhang, object key)
    {
      Plane plane = new Plane();
      plane.Section = section;
      plane.Index = mSections[section].Planes.Count;
      plane.Distance = distance;
      plane.Height = height;
      plane.Pitch = pitch;
      plane.Overhang = overhang;
      plane.Key = key;
      mSections[section].Planes.Add(plane);
    }

    public IEnumerable<Plane> Planes
    {
      get
      {
        foreach (Section section in mSections)
        {
          foreach (Plane plane in section.Planes)
          {
            yield return plane;
          }
        }
      }
    }

    public List<double[]> Outline
    {
      get { return mOutline; }
    }

    public bool Calculate()
    {
      int count = mSections.Count;
      if (count < 3)
      {
        return false;
      }
      // The walls wind counter-clockwise or clockwise; the inside is left or right of them.
      double area = 0.0;
      foreach (Section s in mSections)
      {
        area += s.X1 * s.Y2 - s.X2 * s.Y1;
      }
      if (Math.Abs(area) < Eps)
      {
        return false;
      }
      double side = area > 0.0 ? 1.0 : -1.0;
      foreach (Section s in mSections)
      {
        double dx = s.X2 - s.X1, dy = s.Y2 - s.Y1;
        double length = Math.Sqrt(dx * dx + dy * dy);
        if (length < Eps)
        {
          return false;
        }
        s.Nx = -dy / length * side;
        s.Ny = dx / length * side;
        s.IsVerge = true;
        double first = 0.0, overhang = 0.0;
        bool hasFirst = false;
        foreach (Plane p in s.Planes)
        {
          p.Vertical = Math.Abs(Math.Cos(p.Pitch)) < 0.001;
          if (!p.Vertical)
          {
            s.IsVerge = false;
            double t = Math.Tan(p.Pitch);
            // z = Height + t * (n·(x - wall point) - Distance)
            p.A = t * s.Nx;
            p.B = t * s.Ny;
            p.C = p.Height - t * (s.Nx * s.X1 + s.Ny * s.Y1) - t * p.Distance;
          }
          if (!hasFirst || p.Distance < first)
          {
            first = p.Distance;
            overhang = p.Overhang;
            s.First = p;
            hasFirst = true;
          }
          p.Surfaces.Clear();
          p.EdgeTypes.Clear();
        }
        s.Offset = s.Nx * s.X1 + s.Ny * s.Y1 + first - overhang;
      }
      // Outline: the corners where neighbouring outline lines meet.
      mOutline = new List<double[]>();
      for (int i = 0; i < count; i++)
      {
        Section a = mSections[i];
        Section b = mSections[(i + 1) % count];
        double det = a.Nx * b.Ny - a.Ny * b.Nx;
        if (Math.Abs(det) < 1E-09)
        {
          // Walls in line: the corner is the wall end moved out onto a's outline line.
          double d = a.Offset - (a.Nx * a.X2 + a.Ny * a.Y2);
          mOutline.Add(new double[] { a.X2 + d * a.Nx, a.Y2 + d * a.Ny });
        }
        else
        {
          mOutline.Add(new double[] { (a.Offset * b.Ny - a.Ny * b.Offset) / det, (a.Nx * b.Offset - a.Offset * b.Nx) / det });
        }
      }
      // outline edge k runs from corner k-1 to corner k and belongs to section k
      List<Plane> planes = new List<Plane>(Planes);
      bool concave = false;
      for (int i = 0; i < count; i++)
      {
        concave |= (mSections[i].Nx * mSections[(i + 1) % count].Ny - mSections[i].Ny * mSections[(i + 1) % count].Nx) * side < -1E-09;
      }
      foreach (Plane p in planes)
      {
        if (p.Vertical)
        {
          continue;
        }
        List<double[]> region = concave ? Domain(p.Section, Corners(), side) : Corners();
        // of a concave outline: the parts where another plane holds and is lower
        Poly2List cuts = new Poly2List();
        foreach (Plane q in planes)
        {
          if (q == p || q.Vertical)
          {
            continue;
          }
          // keep where z_p <= z_q
          double a = p.A - q.A, b = p.B - q.B, c = p.C - q.C;
          if (Math.Abs(a) < 1E-12 && Math.Abs(b) < 1E-12)
          {
            // The same plane: the earlier one takes the part in common.
            if (c > Eps || (Math.Abs(c) <= Eps && ComesBefore(q, p)))
            {
              if (concave)
              {
                cuts.Add(Poly(Domain(q.Section, Corners(), side)));
                continue;
              }
              region.Clear();
              break;
            }
            continue;
          }
          if (concave)
          {
            cuts.Add(Poly(Clip(Domain(q.Section, Corners(), side), -a, -b, -c)));
            continue;
          }
          region = Clip(region, a, b, c);
          if (region.Count < 3)
          {
            break;
          }
        }
        foreach (List<double[]> piece in concave ? Subtract(region, cuts) : new List<List<double[]>> { region })
        {
          region = CleanUp(piece);
          if (region.Count < 3 || Math.Abs(Area(region)) < 1E-09)
          {
            continue;
          }
          if (Area(region) < 0.0)
          {
            region.Reverse();
          }
          List<double[]> surface = new List<double[]>();
          List<int> types = new List<int>();
          for (int i = 0; i < region.Count; i++)
          {
            double[] u = region[i];
            double[] v = region[(i + 1) % region.Count];
            surface.Add(new double[] { u[0], u[1], p.A * u[0] + p.B * u[1] + p.C });
            types.Add(EdgeType(p, planes, u, v));
          }
          p.Surfaces.Add(surface);
          p.EdgeTypes.Add(types);
        }
      }
      return true;
    }

    /// <summary>
    /// The outline's corners, edge k running from corner k-1 to corner k.
    /// </summary>
    private List<double[]> Corners()
    {
      List<double[]> corners = new List<double[]>();
      for (int k = 0; k < mOutline.Count; k++)
      {
        double[] c = mOutline[(k + mOutline.Count - 1) % mOutline.Count];
        corners.Add(new double[] { c[0], c[1] });
      }
      return corners;
    }

    /// <summary>
    /// The part of the polygon where the planes of section k hold: inside its outline line and on
    /// the section's side of the lines where its first plane meets the first planes of the sections
    /// before and after it, below them at an outer corner, above them at an inner corner. A verge
    /// (or a section without planes) there bounds nothing.
    /// </summary>
    private List<double[]> Domain(int k, List<double[]> polygon, double side)
    {
      int count = mSections.Count;
      Plane s = mSections[k].First;
      polygon = Clip(polygon, -mSections[k].Nx, -mSections[k].Ny, mSections[k].Offset);
      foreach (int j in new int[] { (k + count - 1) % count, (k + 1) % count })
      {
        Plane n = mSections[j].First;
        if (n == null || s.Vertical || n.Vertical)
        {
          continue;
        }
        Section a = mSections[j == (k + 1) % count ? k : j], b = mSections[j == (k + 1) % count ? j : k];
        double turn = (a.Nx * b.Ny - a.Ny * b.Nx) * side < -1E-09 ? -1.0 : 1.0;
        polygon = Clip(polygon, turn * (s.A - n.A), turn * (s.B - n.B), turn * (s.C - n.C));
      }
      return polygon;
    }

    private static Poly2 Poly(List<double[]> points)
    {
      Poly2 poly = new Poly2();
      foreach (double[] p in points)
      {
        poly.Points.Add(new Vector2(p[0], p[1]));
      }
      return poly;
    }

    /// <summary>
    /// The pieces of the region outside the cuts.
    /// </summary>
    private static List<List<double[]>> Subtract(List<double[]> region, Poly2List cuts)
    {
      List<List<double[]>> pieces = new List<List<double[]>>();
      foreach (Poly2 piece in Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference, new Poly2List { Poly(region) }, cuts))
      {
        List<double[]> points = new List<double[]>();
        foreach (Vector2 v in piece.Points)
        {
          points.Add(new double[] { v.x, v.y });
        }
        pieces.Add(points);
      }
      return pieces;
    }

    private static bool ComesBefore(Plane a, Plane b)
    {
      return a.Section < b.Section || (a.Section == b.Section && a.Index < b.Index);
    }

    /// <summary>
    /// The part of the polygon where a*x + b*y + c &lt;= 0.
    /// </summary>
    private static List<double[]> Clip(List<double[]> polygon, double a, double b, double c)
    {
      List<double[]> result = new List<double[]>();
      int n = polygon.Count;
      for (int i = 0; i < n; i++)
      {
        double[] u = polygon[i];
        double[] v = polygon[(i + 1) % n];
        double fu = a * u[0] + b * u[1] + c;
        double fv = a * v[0] + b * v[1] + c;
        if (fu <= Eps)
        {
          result.Add(u);
        }
        if ((fu < -Eps && fv > Eps) || (fu > Eps && fv < -Eps))
        {
          double t = fu / (fu - fv);
          result.Add(new double[] { u[0] + (v[0] - u[0]) * t, u[1] + (v[1] - u[1]) * t });
        }
      }
      return result;
    }

    private static List<double[]> CleanUp(List<double[]> polygon)
    {
      List<double[]> result = new List<double[]>();
      foreach (double[] p in polygon)
      {
        if (result.Count == 0 || Math.Abs(result[result.Count - 1][0] - p[0]) > 1E-06 || Math.Abs(result[result.Count - 1][1] - p[1]) > 1E-06)
        {
          result.Add(p);
        }
      }
      while (result.Count > 1 && Math.Abs(result[0][0] - result[result.Count - 1][0]) <= 1E-06 && Math.Abs(result[0][1] - result[result.Count - 1][1]) <= 1E-06)
      {
        result.RemoveAt(result.Count - 1);
      }
      bool removed = true;
      while (removed && result.Count >= 3)
      {
        removed = false;
        for (int i = 0; i < result.Count; i++)
        {
          double[] a = result[(i + result.Count - 1) % result.Count];
          double[] b = result[i];
          double[] c = result[(i + 1) % result.Count];
          double cross = (b[0] - a[0]) * (c[1] - b[1]) - (b[1] - a[1]) * (c[0] - b[0]);
          if (Math.Abs(cross) < 1E-10)
          {
            result.RemoveAt(i);
            removed = true;
            break;
          }
        }
      }
      return result;
    }

    private static double Area(List<double[]> polygon)
    {
      double sum = 0.0;
      for (int i = 0; i < polygon.Count; i++)
      {
        double[] u = polygon[i];
        double[] v = polygon[(i + 1) % polygon.Count];
        sum += u[0] * v[1] - v[0] * u[1];
      }
      return 0.5 * sum;
    }

    /// <summary>
    /// Type of the surface edge u→v of plane p (CyRoofEdgeInfo.EDGE_ codes): on the outline it is
    /// eaves (1) or, on a verge section or sloping, verge (4); between two creases of one section a
    /// crease (5); between two planes of different sections a ridge (2) when level, else a hip
    /// (6).
    /// </summary>
    private int EdgeType(Plane p, List<Plane> planes, double[] u, double[] v)
    {
      double mx = 0.5 * (u[0] + v[0]), my = 0.5 * (u[1] + v[1]);
      int count = mSections.Count;
      for (int k = 0; k < count; k++)
      {
        Section s = mSections[k];
        if (Math.Abs(s.Nx * u[0] + s.Ny * u[1] - s.Offset) < 1E-06 && Math.Abs(s.Nx * v[0] + s.Ny * v[1] - s.Offset) < 1E-06)
        {
          if (s.IsVerge || k != p.Section)
          {
            return 4;
          }
          return 1;
        }
      }
      double zu = p.A * u[0] + p.B * u[1] + p.C;
      double zv = p.A * v[0] + p.B * v[1] + p.C;
      foreach (Plane q in planes)
      {
        if (q == p || q.Vertical)
        {
          continue;
        }
        if (Math.Abs(q.A * mx + q.B * my + q.C - (p.A * mx + p.B * my + p.C)) < 1E-06 && Math.Abs(q.A * u[0] + q.B * u[1] + q.C - zu) < 1E-06)
        {
          if (q.Section == p.Section)
          {
            return 5;
          }
          return Math.Abs(zu - zv) < 1E-06 ? 2 : 6;
        }
      }
      return 0;
    }
  }
}
