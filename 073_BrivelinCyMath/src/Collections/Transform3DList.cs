using System;
using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of transformations. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class Transform3DList : List<Transform3D>, ICloneable
  {
    #region CONSTRUCTORS

    public Transform3DList()
    {
    }

    public Transform3DList(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public Transform3DList(IEnumerable<Transform3D> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(Transform3D item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    /// <summary>
    /// Deep copy: a new list of cloned items.
    /// </summary>
    public Transform3DList Copy()
    {
      Transform3DList list = new Transform3DList(this.Count);
      foreach (Transform3D item in this)
        list.Add(item == null ? null : (Transform3D)item.Clone());
      return list;
    }

    /// <summary>
    /// Replaces the items by copies of the source's items.
    /// </summary>
    public void CopyValuesFrom(Transform3DList source)
    {
      if (source == this)
        return;
      this.Clear();
      foreach (Transform3D t in source)
        this.Add(t == null ? null : new Transform3D(t));
    }

    /// <summary>
    /// Replaces the destination's items by copies of this list's items.
    /// </summary>
    public void CopyValuesTo(Transform3DList destination)
    {
      destination.CopyValuesFrom(this);
    }

    public virtual object Clone()
    {
      return this.Copy();
    }

    #endregion // METHODS
  }
}
