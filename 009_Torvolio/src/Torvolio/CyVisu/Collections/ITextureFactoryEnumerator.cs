// ---------------------------------------------------------------------
// Interface for enumerator of this collection
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Collections
{
  using Torvolio.CyVisu.Public;

  /// <summary>
  /// Typed enumerator for texture factories, following the MoveNext, Current and Reset pattern of
  /// IEnumerator.
  /// </summary>
  public interface ITextureFactoryEnumerator
  {

    ITextureFactory Current
    {
      get;				// @fn ITextureFactory Current { get; }
    }

    /// <summary>
    /// Must be called once before the first read of Current, and returns false when no elements
    /// remain.
    /// </summary>
    bool MoveNext();			// @fn bool MoveNext();

    void Reset();			// @fn void Reset();

  }

}
