using System;
using Torvolio.CyMath;

namespace Torvolio.CyRoof
{
  public partial class Poly3W
  {
    /// <summary>
    /// A copy without the points that add nothing to the outline: a point closer than
    /// pointTolerance to the one kept before it, and a point lying in line with its neighbours
    /// (sine of the angle between the two edges below angleTolerance, same direction). The tag
    /// is taken over.
    /// </summary>
    public Poly3W DeleteAligningPoints(double pointTolerance, double angleTolerance)
    {
      Poly3W result = new Poly3W();
      result.Closed = Closed;
      result.Tag = Tag;
      foreach (Vector3 point in Points)
      {
        if (result.Points.Count == 0 || result.Points[result.Points.Count - 1].GetDistanceTo(point) >= pointTolerance)
        {
          result.Points.Add(point);
        }
      }
      if (Closed)
      {
        while (result.Points.Count > 1 && result.Points[0].GetDistanceTo(result.Points[result.Points.Count - 1]) < pointTolerance)
        {
          result.Points.RemoveAt(result.Points.Count - 1);
        }
      }
      bool removed = true;
      while (removed && result.Points.Count > 2)
      {
        removed = false;
        int count = result.Points.Count;
        int first = Closed ? 0 : 1;
        int last = Closed ? count : count - 1;
        for (int i = first; i < last; i++)
        {
          Vector3 a = result.Points[(i + count - 1) % count];
          Vector3 b = result.Points[i];
          Vector3 c = result.Points[(i + 1) % count];
          Vector3 u = b - a;
          Vector3 v = c - b;
          double lu = u.Length, lv = v.Length;
          if (lu <= 0.0 || lv <= 0.0)
          {
            continue;
          }
          if (u.CrossProduct(v).Length / (lu * lv) < angleTolerance && u.DotProduct(v) > 0.0)
          {
            result.Points.RemoveAt(i);
            removed = true;
            break;
          }
        }
      }
      return result;
    }
  }
}
