using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 3D points. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Vector3List : List<Vector3>, ICloneable, IVector3List
  {
    #region CONSTRUCTORS

    public Vector3List()
    {
    }

    public Vector3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same point objects.
    /// </summary>
    public Vector3List(IEnumerable<Vector3> points)
      : base(points)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the point and returns its index.
    /// </summary>
    public new int Add(Vector3 point)
    {
      base.Add(point);
      return this.Count - 1;
    }

    /// <summary>
    /// Index of the first point equal to the given one (near equal when nearEqual is set), -1
    /// when there is none.
    /// </summary>
    public int IndexOf(Vector3 point, bool nearEqual)
    {
      for (int i = 0; i < this.Count; i++)
      {
        if (nearEqual ? this[i].NearEqual(point) : this[i] == point)
          return i;
      }
      return -1;
    }

    /// <summary>
    /// Appends all points of source as a closed outline read from startIndex: source[startIndex]
    /// up to the last point, then source[0] up to source[startIndex - 1].
    /// </summary>
    public void AddRange(Vector3List source, int startIndex)
    {
      int count = source.Count;
      for (int i = 0; i < count; i++)
        this.Add(source[(startIndex + i) % count]);
    }

    /// <summary>
    /// Deep copy: a new list of copied points.
    /// </summary>
    public Vector3List Copy()
    {
      Vector3List list = new Vector3List(this.Count);
      foreach (Vector3 v in this)
        list.Add(v == null ? null : new Vector3(v));
      return list;
    }

    /// <summary>
    /// Replaces the items by copies of the source's items.
    /// </summary>
    public void CopyValuesFrom(Vector3List source)
    {
      if (source == this)
        return;
      this.Clear();
      foreach (Vector3 v in source)
        this.Add(v == null ? null : new Vector3(v));
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// Bounding box of all points.
    /// </summary>
    public BBox3 GetBBox()
    {
      BBox3 box = new BBox3();
      foreach (Vector3 v in this)
        box.AddPoint(v);
      return box;
    }

    /// <summary>
    /// The point nearest to the given one (null for an empty list).
    /// </summary>
    public Vector3 GetNearestPoint(Vector3 point)
    {
      Vector3 nearest = null;
      double best = double.MaxValue;
      foreach (Vector3 v in this)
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
    /// Removes points near equal to their predecessor (and a last point equal to the first).
    /// </summary>
    public void RemoveDuplicates()
    {
      this.RemoveDuplicates(true);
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
          Vector3 prev = this[(i - 1 + n) % n];
          Vector3 next = this[(i + 1) % n];
          double lambda = 0.0;
          Vector3 foot = Vector3.PlumbPoint(this[i], prev, next, ref lambda);
          if (foot.GetDistanceTo(this[i]) <= tolerance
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
    public bool NearEqual(Vector3List list, double tolerance)
    {
      if (list == null || list.Count != this.Count)
        return false;
      for (int i = 0; i < this.Count; i++)
        if (!this[i].NearEqual(list[i], tolerance))
          return false;
      return true;
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Vector3 v in this)
        v.Transform(matrix);
    }

    public void Translate(double dx, double dy, double dz)
    {
      foreach (Vector3 v in this)
        v.Translate(dx, dy, dz);
    }

    /// <summary>
    /// Enumerator over the points; like the list's own, it fails once the list has changed.
    /// </summary>
    public new IVector3Enumerator GetEnumerator()
    {
      return new Enumerator(this);
    }

    #endregion // METHODS

    #region Enumerator

    sealed class Enumerator : IVector3Enumerator, IEnumerator<Vector3>
    {
      readonly List<Vector3> list;
      List<Vector3>.Enumerator inner;

      internal Enumerator(List<Vector3> list)
      {
        this.list = list;
        this.inner = list.GetEnumerator();
      }

      public Vector3 Current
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
