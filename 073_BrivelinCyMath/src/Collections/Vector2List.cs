using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 2D points. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Vector2List : List<Vector2>, ICloneable
  {
    #region CONSTRUCTORS

    public Vector2List()
    {
    }

    public Vector2List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same point objects.
    /// </summary>
    public Vector2List(IEnumerable<Vector2> points)
      : base(points)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the point and returns its index.
    /// </summary>
    public new int Add(Vector2 point)
    {
      base.Add(point);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of copied points.
    /// </summary>
    public Vector2List Copy()
    {
      Vector2List list = new Vector2List(this.Count);
      foreach (Vector2 v in this)
        list.Add(v == null ? null : new Vector2(v));
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// Bounding box of all points.
    /// </summary>
    public BBox2 GetBBox()
    {
      BBox2 box = new BBox2();
      foreach (Vector2 v in this)
        box.AddPoint(v);
      return box;
    }

    /// <summary>
    /// The point nearest to the given one (null for an empty list).
    /// </summary>
    public Vector2 GetNearestPoint(Vector2 point)
    {
      Vector2 nearest = null;
      double best = double.MaxValue;
      foreach (Vector2 v in this)
      {
        double d = v.GetDistanceTo(point);
        if (d < best)
        {
          best = d;
          nearest = v;
        }
      }
      return nearest;
    }

    /// <summary>
    /// Removes every later repetition of a near equal point.
    /// </summary>
    public void RemoveDuplicates()
    {
      this.RemoveDuplicates(false);
    }

    /// <summary>
    /// Removes near equal points. With neighboursOnly, only a point equal to its predecessor
    /// (and a last point equal to the first) goes; otherwise every later repetition goes.
    /// </summary>
    public void RemoveDuplicates(bool neighboursOnly)
    {
      if (neighboursOnly)
      {
        for (int i = this.Count - 1; i > 0; i--)
          if (this[i].NearEqual(this[i - 1]))
            this.RemoveAt(i);
        if (this.Count > 1 && this[this.Count - 1].NearEqual(this[0]))
          this.RemoveAt(this.Count - 1);
        return;
      }

      for (int i = 0; i < this.Count; i++)
        for (int j = this.Count - 1; j > i; j--)
          if (this[j].NearEqual(this[i]))
            this.RemoveAt(j);
    }

    /// <summary>
    /// Removes every point nearer than tolerance to the point kept before it, and a last point
    /// nearer than tolerance to the first (as Poly2.RemoveDuplicates(double) does for an outline).
    /// </summary>
    public void RemoveDuplicates(double tolerance)
    {
      int i = 1;
      while (i < this.Count)
      {
        if (Vector2.TestDistanceLower(this[i - 1], this[i], tolerance))
          this.RemoveAt(i);
        else
          i++;
      }
      if (this.Count > 1 && Vector2.TestDistanceLower(this[this.Count - 1], this[0], tolerance))
        this.RemoveAt(this.Count - 1);
    }

    /// <summary>
    /// Removes points lying on the line between their neighbours (default tolerance).
    /// </summary>
    public void RemoveColinearPoints(bool closed)
    {
      this.RemoveColinearPoints(closed, Poly2.EpsilonDist);
    }

    /// <summary>
    /// Removes points lying within tolerance of the line between their neighbours. In an open
    /// list the ends stay.
    /// </summary>
    public void RemoveColinearPoints(bool closed, double tolerance)
    {
      bool removed = true;
      while (removed && this.Count > 2)
      {
        removed = false;
        int n = this.Count;
        int start = closed ? 0 : 1;
        int end = closed ? n : n - 1;
        for (int i = start; i < end; i++)
        {
          Vector2 prev = this[(i - 1 + n) % n];
          Vector2 next = this[(i + 1) % n];
          if (Vector2.DistancePointLine(this[i], prev, next) <= tolerance
              && (this[i] - prev).DotProduct(next - this[i]) >= 0.0)
          {
            this.RemoveAt(i);
            removed = true;
            break;
          }
        }
      }
    }

    /// <summary>
    /// True when both lists hold pairwise near equal points.
    /// </summary>
    public bool NearEqual(Vector2List list, double tolerance)
    {
      if (list == null || list.Count != this.Count)
        return false;
      for (int i = 0; i < this.Count; i++)
        if (!this[i].NearEqual(list[i], tolerance))
          return false;
      return true;
    }

    /// <summary>
    /// The points' tags in point order, for RestoreTags after an operation that rebuilds the
    /// points.
    /// </summary>
    public object[] BackupTags()
    {
      object[] tags = new object[this.Count];
      for (int i = 0; i < this.Count; i++)
        tags[i] = this[i].Tag;
      return tags;
    }

    /// <summary>
    /// Gives the points the saved tags again, by index (surplus tags or points are left alone).
    /// </summary>
    public void RestoreTags(object[] tags)
    {
      if (tags == null)
        return;
      for (int i = 0; i < this.Count && i < tags.Length; i++)
        this[i].Tag = tags[i];
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Vector2 v in this)
        v.Transform(matrix);
    }

    public void Translate(double dx, double dy)
    {
      foreach (Vector2 v in this)
        v.Translate(dx, dy);
    }

    #endregion // METHODS
  }
}
