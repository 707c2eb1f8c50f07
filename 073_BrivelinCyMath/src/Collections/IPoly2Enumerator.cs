using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Enumerator over the items of a Poly2List.
  /// </summary>
  public interface IPoly2Enumerator
  {
    Poly2 Current { get; }

    bool MoveNext();

    void Reset();
  }
}
