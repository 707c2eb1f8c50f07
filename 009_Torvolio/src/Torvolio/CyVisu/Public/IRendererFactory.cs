// ---------------------------------------------------------------------
// Factory-Interface to create render instances
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using Torvolio.CyVisu.Public;

  // @interface IRendererFactory
  public interface IRendererFactory
  {

    /// <summary>
    /// Name of the renderer type this factory makes.
    /// </summary>
    string Name
    {
      get;				// @fn string Name { get; }
    }

    IRenderer CreateRenderer();		// @fn IRenderer CreateRenderer();

  }

}
