using System;
using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of intersection results. Add returns the index of the new item.
  /// </summary>
  public class IntersectionResultList : List<IntersectionResult>
  {
    public IntersectionResultList()
    {
    }

    /// <summary>
    /// Appends the item and returns its index.
    /// </summary>
    public new int Add(IntersectionResult item)
    {
      base.Add(item);
      return this.Count - 1;
    }
  }
}
