// ---------------------------------------------------------------------
// Factory interface to create materials
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using Torvolio.CyVisu.Public;

  // @interface IMaterialFactory
  public interface IMaterialFactory
  {

    /// <summary>
    /// Name of the material type this factory makes.
    /// </summary>
    string Name
    {
      get;				// @fn string Name { get; }
    }

    IMaterial CreateMaterial();		// @fn IMaterial CreateMaterial();

  }

}
