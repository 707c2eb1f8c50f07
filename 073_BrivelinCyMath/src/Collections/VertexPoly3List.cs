using System;
using System.Collections.Generic;

using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of vertex polygons. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class VertexPoly3List : List<VertexPoly3>, ICloneable
  {
    #region CONSTRUCTORS

    public VertexPoly3List()
    {
    }

    public VertexPoly3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public VertexPoly3List(IEnumerable<VertexPoly3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(VertexPoly3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public VertexPoly3List Copy()
    {
      VertexPoly3List list = new VertexPoly3List(this.Count);
      foreach (VertexPoly3 item in this)
        list.Add(item == null ? null : (VertexPoly3)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    #endregion // METHODS
  }
}
