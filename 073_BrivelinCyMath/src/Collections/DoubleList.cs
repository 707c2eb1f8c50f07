using System;
using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// List of numbers. Add returns the index of the new item.
  /// </summary>
  [Serializable]
  public class DoubleList : List<double>
  {
    public DoubleList()
    {
    }

    public DoubleList(int capacity)
      : base(capacity)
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

    /// <summary>
    /// Removes every value that lies within tolerance of an earlier one.
    /// </summary>
    public void RemoveDuplicates(double tolerance)
    {
      for (int i = 0; i < this.Count; i++)
        for (int j = this.Count - 1; j > i; j--)
          if (Math.Abs(this[j] - this[i]) <= tolerance)
            this.RemoveAt(j);
    }
  }
}
