using System;
using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Collection of numbers. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class DoubleCollection : List<double>
  {
    public DoubleCollection()
    {
    }

    /// <summary>
    /// Appends the value and returns its index.
    /// </summary>
    public new int Add(double value)
    {
      base.Add(value);
      return this.Count - 1;
    }
  }
}
