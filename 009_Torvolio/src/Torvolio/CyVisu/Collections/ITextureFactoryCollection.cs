// ---------------------------------------------------------------------
// Interface for single dimensional collections of a specific type
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Collections
{
  using System;

  using Torvolio.CyVisu.Public;

  /// <summary>
  /// Texture factory collection with the same shape as System.Collections.ICollection, but CopyTo
  /// and the enumerator are typed to ITextureFactory so callers need no casts.
  /// </summary>
  public interface ITextureFactoryCollection
  {

    int Count
    {
      get;				// @fn int Count { get; }
    }

    bool IsSynchronized
    {
      get;				// @fn bool IsSynchronized { get; }
    }

    Object SyncRoot
    {
      get;				// @fn Object SyncRoot { get; }
    }

    /// <summary>
    /// Copies every element into array starting at arrayIndex, so array needs at least arrayIndex
    /// plus Count free slots.
    /// </summary>
    void CopyTo(ITextureFactory[] array, int arrayIndex);
    					// @fn void CopyTo(ITextureFactory[] array, int arrayIndex);

    ITextureFactoryEnumerator GetEnumerator();
    					// @fn ITextureFactoryEnumerator GetEnumerator()

  }

}
