using Torvolio.CyMath.Geo2D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Enumerator over the items of a Line2List.
  /// </summary>
  public interface ILine2Enumerator
  {
    Line2 Current { get; }

    bool MoveNext();

    void Reset();
  }
}
