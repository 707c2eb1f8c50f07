using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 3D lines. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Line3List : List<Line3>, ICloneable
  {
    #region CONSTRUCTORS

    public Line3List()
    {
    }

    public Line3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Line3List(IEnumerable<Line3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Line3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Line3List Copy()
    {
      Line3List list = new Line3List(this.Count);
      foreach (Line3 item in this)
        list.Add(item == null ? null : (Line3)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// A list holding the same lines for callers that may only read: adding or removing lines
    /// on it leaves the given list as it is.
    /// </summary>
    public static Line3List ReadOnly(Line3List list)
    {
      return new Line3List(list);
    }

    /// <summary>
    /// The longest line (null for an empty list).
    /// </summary>
    public Line3 GetLongestLine()
    {
      Line3 longest = null;
      foreach (Line3 l in this)
        if (longest == null || l.Length > longest.Length)
          longest = l;
      return longest;
    }

    /// <summary>
    /// Joins lines running along y (vertical) or along x that lie on one line and overlap or
    /// touch into single lines (see MergeLines(Line3List, bool, bool)).
    /// </summary>
    public static Line3List MergeLines(Line3List lines, bool vertical)
    {
      return MergeLines(lines, vertical, true);
    }

    /// <summary>
    /// Joins lines running along y (vertical) or along x that lie on one line and overlap into
    /// single lines running in the positive direction; with mergeTouching, lines whose ends only
    /// meet are joined as well. Lines in other directions are passed on as copies.
    /// </summary>
    public static Line3List MergeLines(Line3List lines, bool vertical, bool mergeTouching)
    {
      Line3List result = new Line3List();
      Line3List along = new Line3List();
      foreach (Line3 l in lines)
      {
        Vector3 d = l.GetDirection(true);
        bool parallel = vertical
          ? Util.NearZero(d.x, Poly2.EpsilonDist) && Util.NearZero(d.z, Poly2.EpsilonDist)
          : Util.NearZero(d.y, Poly2.EpsilonDist) && Util.NearZero(d.z, Poly2.EpsilonDist);
        Line3 c = new Line3(l);
        if (!parallel || l.Length < Poly2.EpsilonDist)
        {
          result.Add(c);
          continue;
        }
        if ((vertical ? c.p2.y - c.p1.y : c.p2.x - c.p1.x) < 0.0)
          c.SwapPoints();
        along.Add(c);
      }

      // Sorted by the fixed coordinates, then by the start along the direction.
      along.Sort(delegate(Line3 a, Line3 b)
      {
        int c = (vertical ? a.p1.x : a.p1.y).CompareTo(vertical ? b.p1.x : b.p1.y);
        if (c == 0)
          c = a.p1.z.CompareTo(b.p1.z);
        return c != 0 ? c : (vertical ? a.p1.y : a.p1.x).CompareTo(vertical ? b.p1.y : b.p1.x);
      });

      Line3 current = null;
      foreach (Line3 l in along)
      {
        if (current != null
            && Util.NearEqual(vertical ? current.p1.x : current.p1.y, vertical ? l.p1.x : l.p1.y, Poly2.EpsilonDist)
            && Util.NearEqual(current.p1.z, l.p1.z, Poly2.EpsilonDist))
        {
          double end = vertical ? current.p2.y : current.p2.x;
          double start = vertical ? l.p1.y : l.p1.x;
          if (start < end - Poly2.EpsilonDist || (mergeTouching && start <= end + Poly2.EpsilonDist))
          {
            if ((vertical ? l.p2.y : l.p2.x) > end)
              current.p2.CopyValuesFrom(l.p2);
            continue;
          }
        }
        current = l;
        result.Add(current);
      }
      return result;
    }

    /// <summary>
    /// Bounding box of all lines.
    /// </summary>
    public BBox3 GetBBox()
    {
      BBox3 box = new BBox3();
      foreach (Line3 l in this)
        box.AddBounds(l.GetBBox());
      return box;
    }

    /// <summary>
    /// The line whose segment comes nearest to the point (the first of equally near ones), null
    /// for an empty list.
    /// </summary>
    public Line3 GetNearestLine(Vector3 point)
    {
      Line3 nearest = null;
      double nearestDistance = 0.0;
      foreach (Line3 l in this)
      {
        double lambda = Math.Max(0.0, Math.Min(1.0, l.GetLambdaPlumb(point)));
        double distance = point.GetDistanceTo(l.p1 + (l.p2 - l.p1) * lambda);
        if (nearest == null || distance < nearestDistance)
        {
          nearest = l;
          nearestDistance = distance;
        }
      }
      return nearest;
    }

    /// <summary>
    /// Chains copies of the lines into polygons, as Line2List.CreatePolygons does: each polygon
    /// takes the first line left and then every line whose p1 meets its end or whose p2 meets its
    /// start. The polygons get the given closed state; closed ones are turned to the winding when
    /// it is Clockwise or CounterClockwise.
    /// </summary>
    public Poly3List CreatePolygons(bool closed, Util.WindingRule winding)
    {
      Poly3List result = new Poly3List();
      Line3List rest = this.Copy();
      while (rest.Count > 0)
      {
        Vector3List points = new Vector3List();
        points.Add(rest[0].p1);
        points.Add(rest[0].p2);
        rest.RemoveAt(0);
        bool attached = true;
        while (attached)
        {
          attached = false;
          for (int i = 0; i < rest.Count; i++)
          {
            if (rest[i].p1.NearEqual(points[points.Count - 1]))
            {
              points.Add(rest[i].p2);
              rest.RemoveAt(i);
              attached = true;
              break;
            }
            if (rest[i].p2.NearEqual(points[0]))
            {
              points.Insert(0, rest[i].p1);
              rest.RemoveAt(i);
              attached = true;
              break;
            }
          }
        }
        Poly3 p = new Poly3(points, closed);
        if (closed && p.PointCount > 2
            && (winding == Util.WindingRule.Clockwise || winding == Util.WindingRule.CounterClockwise))
          p.Winding = winding;
        result.Add(p);
      }
      return result;
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Line3 l in this)
        l.Transform(matrix);
    }

    public void Translate(Vector3 translation)
    {
      foreach (Line3 l in this)
        l.Translate(translation);
    }

    /// <summary>
    /// Enumerator over the items; like the list's own, it fails once the list has changed.
    /// </summary>
    public new ILine3Enumerator GetEnumerator()
    {
      return new Enumerator(this);
    }

    #endregion // METHODS

    #region Enumerator

    sealed class Enumerator : ILine3Enumerator, IEnumerator<Line3>
    {
      readonly List<Line3> list;
      List<Line3>.Enumerator inner;

      internal Enumerator(List<Line3> list)
      {
        this.list = list;
        this.inner = list.GetEnumerator();
      }

      public Line3 Current
      {
        get { return inner.Current; }
      }

      object IEnumerator.Current
      {
        get { return inner.Current; }
      }

      public bool MoveNext()
      {
        return inner.MoveNext();
      }

      public void Reset()
      {
        inner = list.GetEnumerator();
      }

      public void Dispose()
      {
        inner.Dispose();
      }
    }

    #endregion // Enumerator
  }
}
