namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Editable list of 3D points (snap point lists of the scene nodes).
  /// </summary>
  public interface IVector3List : IVector3Collection
  {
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
