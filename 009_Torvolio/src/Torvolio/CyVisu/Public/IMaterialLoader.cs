// ---------------------------------------------------------------------
// Interface for loading materials
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System.IO;

  using Torvolio.PrilaZo.IO;

  // @interface IMaterialLoader
  public interface IMaterialLoader : ITorvolioLoader
  {
  
    /// <summary>
    /// Loads one material from a file or stream.
    /// </summary>
    IMaterial Load(string fileName);	// @fn IMaterial Load(string fileName);

    IMaterial Load(Stream inStream);	// @fn IMaterial Load(Stream inStream);

  }

}
