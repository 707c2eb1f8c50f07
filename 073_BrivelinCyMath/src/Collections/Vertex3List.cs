using System;
using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of mesh vertices. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Vertex3List : List<Vertex3>, ICloneable
  {
    #region CONSTRUCTORS

    public Vertex3List()
    {
    }

    public Vertex3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Vertex3List(IEnumerable<Vertex3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Vertex3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Vertex3List Copy()
    {
      Vertex3List list = new Vertex3List(this.Count);
      foreach (Vertex3 item in this)
        list.Add(item == null ? null : (Vertex3)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    #endregion // METHODS
  }
}
