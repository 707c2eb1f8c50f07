using System.Collections.Generic;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Editable list of 3D points (snap point lists of the scene nodes).
  /// </summary>
  public interface IVector3List : IEnumerable<Vector3>
  {
    int Count { get; }

    Vector3 this[int index] { get; set; }

    /// <summary>
    /// Appends the point and returns its index.
    /// </summary>
    int Add(Vector3 point);

    bool Remove(Vector3 point);

    void RemoveAt(int index);

    void Clear();
  }
}
