using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 2D polygons. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Poly2List : List<Poly2>, ICloneable
  {
    #region CONSTRUCTORS

    public Poly2List()
    {
    }

    public Poly2List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Poly2List(IEnumerable<Poly2> items)
      : base(items)
    {
    }

    /// <summary>
    /// xy projections of the 3D polygons.
    /// </summary>
    public Poly2List(Poly3List polys)
      : base(polys.Count)
    {
      foreach (Poly3 p in polys)
        this.Add(new Poly2(p));
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Poly2 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Poly2List Copy()
    {
      Poly2List list = new Poly2List(this.Count);
      foreach (Poly2 item in this)
        list.Add(item == null ? null : (Poly2)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// Bounding box of all polygons.
    /// </summary>
    public BBox2 GetBBox()
    {
      BBox2 box = new BBox2();
      foreach (Poly2 p in this)
        box.AddBounds(p.Points.GetBBox());
      return box;
    }

    /// <summary>
    /// Convex hull around the points of all polygons.
    /// </summary>
    public Poly2 ConvexHull()
    {
      Vector2List points = new Vector2List();
      foreach (Poly2 p in this)
        points.AddRange(p.Points);
      return Poly2.ConvexHull(points);
    }

    /// <summary>
    /// Removes the polygons with too few points (see Poly2.IsValid).
    /// </summary>
    public void RemoveInvalidPolygons()
    {
      this.RemoveAll(p => p == null || !p.IsValid);
    }

    /// <summary>
    /// Removes null polygons and polygons without points; with zeroArea also those whose area
    /// is near zero.
    /// </summary>
    public void RemoveEmptyPolygons(bool zeroArea)
    {
      this.RemoveAll(p => p == null || p.PointCount == 0 || (zeroArea && Util.NearZero(p.Area)));
    }

    /// <summary>
    /// Removes duplicate and collinear points of every polygon (see Poly2.RemoveUnnecessaryPoints).
    /// </summary>
    public void RemoveUnnecessaryPoints()
    {
      foreach (Poly2 p in this)
        if (p != null)
          p.RemoveUnnecessaryPoints();
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Poly2 p in this)
        p.Transform(matrix);
    }

    public void Translate(double dx, double dy)
    {
      foreach (Poly2 p in this)
        p.Translate(dx, dy);
    }

    /// <summary>
    /// Enumerator over the items; like the list's own, it fails once the list has changed.
    /// </summary>
    public new IPoly2Enumerator GetEnumerator()
    {
      return new Enumerator(this);
    }

    #endregion // METHODS

    #region Enumerator

    sealed class Enumerator : IPoly2Enumerator, IEnumerator<Poly2>
    {
      readonly List<Poly2> list;
      List<Poly2>.Enumerator inner;

      internal Enumerator(List<Poly2> list)
      {
        this.list = list;
        this.inner = list.GetEnumerator();
      }

      public Poly2 Current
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
