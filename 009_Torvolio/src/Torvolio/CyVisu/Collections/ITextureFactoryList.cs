// ---------------------------------------------------------------------
// Interface for list of this collection
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Collections
{
  using Torvolio.CyVisu.Public;

  // @interface ITextureFactoryList
  public interface ITextureFactoryList : ITextureFactoryCollection
  {

    bool IsFixedSize
    {
      get;				// @fn bool IsFixedSize { get; }
    }

    bool IsReadOnly
    {
      get;				// @fn bool IsReadOnly { get; }
    }
    
    /// <summary>
    /// Indexed access to texture factories, valid for indexes from zero to Count minus one.
    /// </summary>
    ITextureFactory this[int index]
    {
      get;
      set;				// @fn ITextureFactory this[int index] { get; set; }
    }
    
    /// <summary>
    /// Returns the position at which the factory was stored.
    /// </summary>
    int Add(ITextureFactory value);	// @fn int Add(ITextureFactory value);

    void Clear();			// @fn void Clear();

    /// <summary>
    /// Uses the same equality test as IndexOf and Remove.
    /// </summary>
    bool Contains(ITextureFactory value);
    					// @fn bool Contains(ITextureFactory value);

    int IndexOf(ITextureFactory value);	// @fn int IndexOf(ITextureFactory value);

    /// <summary>
    /// Shifts the element at index and all later ones up by one position.
    /// </summary>
    void Insert(int index, ITextureFactory value);
    					// @fn void Insert(int index, ITextureFactory value);

    void Remove(ITextureFactory value);	// @fn void Remove(ITextureFactory value);

    /// <summary>
    /// Shifts all later elements down by one, so indexes held past this position change.
    /// </summary>
    void RemoveAt(int index);		// @fn void RemoveAt(int index);

  }

}
