using System;
using System.Collections.Generic;

using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of trapezoids. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Trapezoid3List : List<Trapezoid3>, ICloneable
  {
    #region CONSTRUCTORS

    public Trapezoid3List()
    {
    }

    public Trapezoid3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Trapezoid3List(IEnumerable<Trapezoid3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Trapezoid3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Trapezoid3List Copy()
    {
      Trapezoid3List list = new Trapezoid3List(this.Count);
      foreach (Trapezoid3 item in this)
        list.Add(item == null ? null : (Trapezoid3)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    #endregion // METHODS
  }
}
