namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Enumerator over the points of a Vector3List.
  /// </summary>
  public interface IVector3Enumerator
  {
    Vector3 Current { get; }

    bool MoveNext();

    void Reset();
  }
}
