using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyMath.Collections
{
  /// <summary>
  /// Enumerator over the items of a Line3List.
  /// </summary>
  public interface ILine3Enumerator
  {
    Line3 Current { get; }

    bool MoveNext();

    void Reset();
  }
}
