using System;
using System.Collections.Generic;

using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of mesh triangles. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class VertexTriangle3List : List<VertexTriangle3>, ICloneable
  {
    #region CONSTRUCTORS

    public VertexTriangle3List()
    {
    }

    public VertexTriangle3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public VertexTriangle3List(IEnumerable<VertexTriangle3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(VertexTriangle3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public VertexTriangle3List Copy()
    {
      VertexTriangle3List list = new VertexTriangle3List(this.Count);
      foreach (VertexTriangle3 item in this)
        list.Add(item == null ? null : (VertexTriangle3)item.Clone());
      return list;
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    #endregion // METHODS
  }
}
