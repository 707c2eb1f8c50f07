using System;
using System.Collections.Generic;

using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 2D triangles. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Triangle2List : List<Triangle2>, ICloneable
  {
    #region CONSTRUCTORS

    public Triangle2List()
    {
    }

    public Triangle2List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Triangle2List(IEnumerable<Triangle2> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Triangle2 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Triangle2List Copy()
    {
      Triangle2List list = new Triangle2List(this.Count);
      foreach (Triangle2 item in this)
        list.Add(item == null ? null : (Triangle2)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    #endregion // METHODS
  }
}
