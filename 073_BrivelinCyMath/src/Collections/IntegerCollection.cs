using System;
using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Collection of whole numbers (indices).
  /// </summary>
  [Serializable]
  public class IntegerCollection : List<int>
  {
    public IntegerCollection()
    {
    }
  }
}
