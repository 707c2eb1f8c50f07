using System;
using System.Collections.Generic;

using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of polygon dissections. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class DissectionResult3List : List<DissectionResult3>
  {
    #region CONSTRUCTORS

    public DissectionResult3List()
    {
    }

    public DissectionResult3List(int capacity)
      : base(capacity)
    {
    }

    /// <summary>
    /// List holding the same item objects.
    /// </summary>
    public DissectionResult3List(IEnumerable<DissectionResult3> items)
      : base(items)
    {
    }

    #endregion // CONSTRUCTORS

    #region METHODS

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(DissectionResult3 item)
    {
      base.Add(item);
      return this.Count - 1;
    }

    #endregion // METHODS
  }
}
