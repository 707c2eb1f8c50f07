// ---------------------------------------------------------------------
// Enumeration for drag&drop modes of objects
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System.ComponentModel;
  using System.Runtime.InteropServices;

  // @enum DropMode
  [ ComVisible(true) ]
  [ TypeConverter(typeof(LocalizedEnumConverter)) ]
  public enum DropMode
  {
    /// <summary>
    /// Names are shown through LocalizedEnumConverter, so a new value also needs a localized name.
    /// </summary>
    None,				// no drop support
    Fixed,				// object cannot be moved
    Floor,				// object can only be moved along the floor
    /// <summary>
    /// Values are numbered from zero in order, so new modes go at the end.
    /// </summary>
    Ceiling,				// object can only be moved along the ceiling
    Object,				// object can be moved onto other objects
    FixedHeight,			// object stands at its floor height above the terrain
    // named by the placing of mesh objects (056 BMeshObject.cs), the catalog's info pages (019 InfoObject.cs,
    // InfoGroup.cs, InfoRailing.cs, InfoFences.cs) and the converter (053 ObjectConvertPage.cs, ConverterSettings.cs),
    // each its own
    DropToRoof,
    DropToFoil,
    DM_CURSOR,
    DM_STICK,
    Snap,
    Flush,
    ObjectSnap,
    World,
    Automatic,
    DROP_MODE_FREE,
    DROP_MODE_CEILING,
    DROP_MODE_FLOOR,
    DROP_MODE_NONE,
    DropToGeometry
  }

}
