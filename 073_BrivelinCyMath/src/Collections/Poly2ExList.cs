using System;
using System.Collections.Generic;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 2D polygons with holes. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Poly2ExList : List<Poly2Ex>, ICloneable
  {
    #region CONSTRUCTORS

    public Poly2ExList()
    {
    }

    public Poly2ExList(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Poly2ExList(IEnumerable<Poly2Ex> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Poly2Ex item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Poly2ExList Copy()
    {
      Poly2ExList list = new Poly2ExList(this.Count);
      foreach (Poly2Ex item in this)
        list.Add(item == null ? null : (Poly2Ex)item.Clone());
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
        foreach (Poly2Ex p in this)
          area += p.Area;
        return area;
      }
    }

    public void Transform(Matrix4 matrix)
    {
      foreach (Poly2Ex p in this)
        p.Transform(matrix);
    }

    /// <summary>
    /// Moves every polygon by the x and y of the translation (as Poly3ExList.Translate does in 3D).
    /// </summary>
    public void Translate(Vector3 translation)
    {
      foreach (Poly2Ex p in this)
        p.Translate(translation.x, translation.y);
    }

    /// <summary>
    /// The bounding box of all polygons; empty for an empty list.
    /// </summary>
    public BBox2 GetBBox()
    {
      BBox2 box = new BBox2();
      foreach (Poly2Ex p in this)
        box.AddBounds(p.GetBBox());
      return box;
    }

    /// <summary>
    /// Convex hull of the points of all contours.
    /// </summary>
    public Poly2 ConvexHull()
    {
      Vector2List points = new Vector2List();
      foreach (Poly2Ex p in this)
        foreach (Poly2 contour in p.Contours)
          points.AddRange(contour.Points);
      return Poly2.ConvexHull(points);
    }

    #endregion // METHODS
  }
}
