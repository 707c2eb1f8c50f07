// ---------------------------------------------------------------------
// Enumeration for the different types of CYA objects
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Files
{

  public enum CygObjectType
  {

    /// <summary>
    /// Zero is the default value of a field of this type that was never set.
    /// </summary>
    NotSpecified = 0,
    Window,				// normal window
    Door,				// door
    RoofWindow,				// roof window
    /// <summary>
    /// A new kind goes after this one, so the values already in use keep their numbers.
    /// </summary>
    SolarPanel,				// Solar Panel
    Column,				// column
    Wall,				// wall
    Plane,				// plane
    LightBulb,				// light bulb
    Radiator,				// radiator
    LightStrip,				// light strip
    PLUDocument,				// PLU document
    // 019_TorvolioCyCatalog/src/ChunkData/InfoChunkPage.cs: the page of 2D symbols and groups holds one combo
    // entry (InitGraphics2D, InitGoup), writes None on export and reads the type back as the combo index
    // (int)info.ObjectType, so None is the number 0
    None = NotSpecified

  }

}
