using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 2D lines. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Line2List : List<Line2>, ICloneable, ILine2List
  {
    #region CONSTRUCTORS

    public Line2List()
    {
    }

    public Line2List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Line2List(IEnumerable<Line2> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Line2 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Line2List Copy()
    {
      Line2List list = new Line2List(this.Count);
      foreach (Line2 item in this)
        list.Add(item == null ? null : (Line2)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// Bounding box of all lines.
    /// </summary>
    public BBox2 GetBBox()
    {
      BBox2 box = new BBox2();
      foreach (Line2 l in this)
        box.AddBounds(l.GetBBox());
      return box;
    }

    /// <summary>
    /// Chains copies of the lines into polygons (see Poly2(Line2List)) with the given closed
    /// state; closed ones are turned to the winding unless it is None.
    /// </summary>
    public Poly2List CreatePolygons(bool closed, Util.WindingRule winding)
    {
      Poly2List result = new Poly2List();
      Line2List rest = this.Copy();
      while (rest.Count > 0)
      {
        Poly2 p = new Poly2(rest);
        p.Closed = closed;
        if (closed && p.PointCount > 2
            && (winding == Util.WindingRule.Clockwise || winding == Util.WindingRule.CounterClockwise))
          p.Winding = winding;
        result.Add(p);
      }
      return result;
    }

    /// <summary>
    /// The lines parallel to the given one and running its way (with bothDirections also the
    /// other way).
    /// </summary>
    public Line2List GetLinesInDirection(Line2 line, bool bothDirections)
    {
      Line2List result = new Line2List();
      Vector2 dir = line.GetDirection(true);
      foreach (Line2 l in this)
      {
        if (!l.IsParallelTo(line))
          continue;
        if (bothDirections || l.GetDirection(true).DotProduct(dir) > 0.0)
          result.Add(l);
      }
      return result;
    }

    /// <summary>
    /// The line whose segment comes nearest to the point (the first of equally near ones), null
    /// for an empty list.
    /// </summary>
    public Line2 GetNearestLine(Vector2 point)
    {
      Line2 nearest = null;
      double nearestDistance = 0.0;
      foreach (Line2 l in this)
      {
        double lambda = Math.Max(0.0, Math.Min(1.0, l.GetLambdaPlumb(point)));
        double distance = point.GetDistanceTo(l.CreateCollinearPointEx(lambda));
        if (nearest == null || distance < nearestDistance)
        {
          nearest = l;
          nearestDistance = distance;
        }
      }
      return nearest;
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Line2 l in this)
        l.Transform(matrix);
    }

    public void Translate(double dx, double dy)
    {
      foreach (Line2 l in this)
        l.Translate(dx, dy);
    }

    /// <summary>
    /// Enumerator over the items; like the list's own, it fails once the list has changed.
    /// </summary>
    public new ILine2Enumerator GetEnumerator()
    {
      return new Enumerator(this);
    }

    #endregion // METHODS

    #region Enumerator

    sealed class Enumerator : ILine2Enumerator, IEnumerator<Line2>
    {
      readonly List<Line2> list;
      List<Line2>.Enumerator inner;

      internal Enumerator(List<Line2> list)
      {
        this.list = list;
        this.inner = list.GetEnumerator();
      }

      public Line2 Current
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
