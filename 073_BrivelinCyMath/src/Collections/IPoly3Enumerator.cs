using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Enumerator over the items of a Poly3List.
  /// </summary>
  public interface IPoly3Enumerator
  {
    Poly3 Current { get; }

    bool MoveNext();

    void Reset();
  }
}
