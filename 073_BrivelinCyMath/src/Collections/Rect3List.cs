using System;
using System.Collections.Generic;

using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of 3D rectangles. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Rect3List : List<Rect3>, ICloneable
  {
    #region CONSTRUCTORS

    public Rect3List()
    {
    }

    public Rect3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Rect3List(IEnumerable<Rect3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Rect3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Rect3List Copy()
    {
      Rect3List list = new Rect3List(this.Count);
      foreach (Rect3 item in this)
        list.Add(item == null ? null : (Rect3)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    #endregion // METHODS
  }
}
