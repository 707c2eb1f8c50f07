using System;
using Torvolio.PrilaZo;

namespace Torvolio.CyMath
{
  /// <summary>
  /// Thrown when a polygon has too few points for the operation.
  /// </summary>
  [Serializable]
  public class InvalidPolygonException : BaseException
  {
    public InvalidPolygonException(string message)
      : base(message)
    {
    }
  }
}
