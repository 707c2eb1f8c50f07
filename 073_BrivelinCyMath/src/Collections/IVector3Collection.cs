using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Read-only view of a collection of 3D points.
  /// </summary>
  public interface IVector3Collection : IEnumerable<Vector3>
  {
    int Count { get; }
  }
}
