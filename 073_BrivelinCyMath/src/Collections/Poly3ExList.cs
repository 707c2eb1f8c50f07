using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 3D polygons with holes. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Poly3ExList : List<Poly3Ex>, ICloneable
  {
    #region CONSTRUCTORS

    public Poly3ExList()
    {
    }

    public Poly3ExList(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Poly3ExList(IEnumerable<Poly3Ex> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Poly3Ex item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Poly3ExList Copy()
    {
      Poly3ExList list = new Poly3ExList(this.Count);
      foreach (Poly3Ex item in this)
        list.Add(item == null ? null : (Poly3Ex)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    /// <summary>
    /// Sum of the areas.
    /// </summary>
    public double Area
    {
      get
      {
        double area = 0.0;
        foreach (Poly3Ex p in this)
          area += p.Area;
        return area;
      }
    }

    /// <summary>
    /// The polygon of the largest area (the first of equal ones), null for an empty list.
    /// </summary>
    public Poly3Ex GetLargestPoly()
    {
      Poly3Ex largest = null;
      double largestArea = 0.0;
      foreach (Poly3Ex p in this)
      {
        double area = p.Area;
        if (largest == null || area > largestArea)
        {
          largest = p;
          largestArea = area;
        }
      }
      return largest;
    }

    /// <summary>
    /// Bounding box of all polygons.
    /// </summary>
    public BBox3 GetBBox()
    {
      BBox3 box = new BBox3();
      foreach (Poly3Ex p in this)
        box.AddBounds(p.GetBBox());
      return box;
    }

    public void Translate(Vector3 translation)
    {
      foreach (Poly3Ex p in this)
        p.Translate(translation);
    }

    /// <summary>
    /// Rotates every polygon by angle around the axis through center.
    /// </summary>
    public void Rotate(Vector3 center, Vector3 axis, double angle)
    {
      foreach (Poly3Ex p in this)
        p.Rotate(center, axis, angle);
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Poly3Ex p in this)
        p.Transform(matrix);
    }

    /// <summary>
    /// The polygons projected into the xy plane (plan view).
    /// </summary>
    public Poly2ExList Flatten()
    {
      Poly2ExList result = new Poly2ExList(this.Count);
      foreach (Poly3Ex p in this)
        result.Add(new Poly2Ex(p));
      return result;
    }

    /// <summary>
    /// Adds the hole to the polygon whose outline holds it (the smallest of several); a hole
    /// that no outline holds is dropped. Outlines must be added before their holes.
    /// </summary>
    public void AddHole(Poly3 hole)
    {
      if (hole == null || hole.PointCount == 0)
        return;
      Poly3Ex owner = null;
      foreach (Poly3Ex p in this)
        if (p.Contours[0].IsPointInside(hole.Points[0], true, true)
            && (owner == null || p.Contours[0].Area < owner.Contours[0].Area))
          owner = p;
      if (owner != null)
        owner.AddHole(hole);
    }

    /// <summary>
    /// The polygons whose plane normal is near equal to the given one (same items, no copies).
    /// </summary>
    public Poly3ExList GetPolys(Vector3 normal)
    {
      Poly3ExList result = new Poly3ExList();
      foreach (Poly3Ex p in this)
        if (p.GetPolygonPlane().Normal.NearEqual(normal))
          result.Add(p);
      return result;
    }

    /// <summary>
    /// True when a polygon of this list and one of the other list lying in the same plane
    /// overlap: their outline edges cross or one holds a point of the other. With touching,
    /// outlines that only share edge pieces or corners count too. Polygons in different planes
    /// never count.
    /// </summary>
    public bool IsInstersecting(Poly3ExList other, bool touching)
    {
      if (other == null)
        return false;
      foreach (Poly3Ex a in this)
      {
        Plane plane = a.GetPolygonPlane();
        BBox3 boxA = a.GetBBox();
        boxA.Inflate(Util.Epsilon);
        foreach (Poly3Ex b in other)
        {
          if (b == null || b.ContourCount == 0 || b.Contours[0].PointCount == 0)
            continue;
          if (!plane.Normal.IsParallelTo(b.GetPolygonPlane().Normal)
              || !Util.NearZero(plane.GetDistance(b.Contours[0].Points[0]))
              || !boxA.IntersectsBounds(b.GetBBox()))
            continue;
          Poly2 pa = a.Contours[0].Flatten(plane);
          Poly2 pb = b.Contours[0].Flatten(plane);
          if (pa.IsIntersecting(pb))
            return true;
          foreach (Vector2 v in pb.Points)
            if (pa.IsPointInside(v, touching, touching))
              return true;
          foreach (Vector2 v in pa.Points)
            if (pb.IsPointInside(v, touching, touching))
              return true;
        }
      }
      return false;
    }

    /// <summary>
    /// Enumerator over the items; like the list's own, it fails once the list has changed.
    /// </summary>
    public new IPoly3ExEnumerator GetEnumerator()
    {
      return new Enumerator(this);
    }

    #endregion // METHODS

    #region Enumerator

    sealed class Enumerator : IPoly3ExEnumerator, IEnumerator<Poly3Ex>
    {
      readonly List<Poly3Ex> list;
      List<Poly3Ex>.Enumerator inner;

      internal Enumerator(List<Poly3Ex> list)
      {
        this.list = list;
        this.inner = list.GetEnumerator();
      }

      public Poly3Ex Current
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
