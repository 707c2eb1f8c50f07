// ---------------------------------------------------------------------
// Interface for list of this collection
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Collections
{
  using Torvolio.CyVisu.Public;

  // @interface ITextureList
  public interface ITextureList : ITextureCollection
  {

    /// <summary>
    /// Typed list of textures with the same members as ITextureFactoryList but for ITexture.
    /// </summary>
    bool IsFixedSize
    {
      get;				// @fn bool IsFixedSize { get; }
    }

    bool IsReadOnly
    {
      get;				// @fn bool IsReadOnly { get; }
    }
    
    /// <summary>
    /// Indexed access to textures, valid for indexes from zero to Count minus one.
    /// </summary>
    ITexture this[int index]
    {
      get;
      set;				// @fn ITexture this[int index] { get; set; }
    }
    
    /// <summary>
    /// Returns the position at which the texture was stored.
    /// </summary>
    int Add(ITexture value);		// @fn int Add(ITexture value);

    void Clear();			// @fn void Clear();

    bool Contains(ITexture value);
    					// @fn bool Contains(ITexture value);

    int IndexOf(ITexture value);	// @fn int IndexOf(ITexture value);

    /// <summary>
    /// Shifts the element at index and all later ones up by one position.
    /// </summary>
    void Insert(int index, ITexture value);
    					// @fn void Insert(int index, ITexture value);

    void Remove(ITexture value);	// @fn void Remove(ITexture value);

    /// <summary>
    /// Shifts all later elements down by one, so indexes held past this position change.
    /// </summary>
    void RemoveAt(int index);		// @fn void RemoveAt(int index);

  }

}
