// ---------------------------------------------------------------------
// Interface for material writers
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using Torvolio.CyVisu.Public;

  // @interface IMaterialWriter
  public interface IMaterialWriter : Torvolio.PrilaZo.IO.IWriter
  {
  
    /// <summary>
    /// Writes the material to a file or stream and returns false if it fails.
    /// </summary>
    bool Write(IMaterial mat, string fileName);
					// @fn bool Write(IMaterial mat, string fileName);

    bool Write(IMaterial mat, System.IO.Stream inStream);
					// @fn bool Write(IMaterial mat, System.IO.Stream inStream);

  }

}
