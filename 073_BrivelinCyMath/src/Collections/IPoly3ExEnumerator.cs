using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Enumerator over the items of a Poly3ExList.
  /// </summary>
  public interface IPoly3ExEnumerator
  {
    Poly3Ex Current { get; }

    bool MoveNext();

    void Reset();
  }
}
