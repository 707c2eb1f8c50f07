using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 3D polygons. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Poly3List : List<Poly3>, ICloneable
  {
    #region CONSTRUCTORS

    public Poly3List()
    {
    }

    public Poly3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Poly3List(IEnumerable<Poly3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Poly3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Poly3List Copy()
    {
      Poly3List list = new Poly3List(this.Count);
      foreach (Poly3 item in this)
        list.Add(item == null ? null : (Poly3)item.Clone());
      return list;
    }

    /// <summary>
    /// Replaces the items by copies of the source's items.
    /// </summary>
    public void CopyValuesFrom(Poly3List source)
    {
      if (source == this)
        return;
      this.Clear();
      foreach (Poly3 v in source)
        this.Add(v == null ? null : (Poly3)v.Clone());
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// Bounding box of all polygons.
    /// </summary>
    public BBox3 GetBBox()
    {
      BBox3 box = new BBox3();
      foreach (Poly3 p in this)
        box.AddBounds(p.Points.GetBBox());
      return box;
    }

    public void Translate(Vector3 translation)
    {
      foreach (Poly3 p in this)
        p.Translate(translation);
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Poly3 p in this)
        p.Transform(matrix);
    }

    /// <summary>
    /// Enumerator over the items; like the list's own, it fails once the list has changed.
    /// </summary>
    public new IPoly3Enumerator GetEnumerator()
    {
      return new Enumerator(this);
    }

    #endregion // METHODS

    #region Enumerator

    sealed class Enumerator : IPoly3Enumerator, IEnumerator<Poly3>
    {
      readonly List<Poly3> list;
      List<Poly3>.Enumerator inner;

      internal Enumerator(List<Poly3> list)
      {
        this.list = list;
        this.inner = list.GetEnumerator();
      }

      public Poly3 Current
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
