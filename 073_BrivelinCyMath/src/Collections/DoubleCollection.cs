using System;
using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Collection of numbers held as DoubleObject items (read as list[i].Value). Add returns the
  /// index of the new item.
  /// </summary>
  [Serializable]
  public class DoubleCollection : List<DoubleObject>
  {
    public DoubleCollection()
    {
    }

    /// <summary>
    /// Appends the value and returns its index.
    /// </summary>
    public int Add(double value)
    {
      base.Add(new DoubleObject(value));
      return this.Count - 1;
    }
  }
}
