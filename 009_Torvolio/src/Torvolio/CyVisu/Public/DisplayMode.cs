// ---------------------------------------------------------------------
// Enumeration of display modes
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System.Runtime.InteropServices;

  using Torvolio.CyMath;
  using Torvolio.CyVisu.Collections;

  // @enum DisplayMode
  [ ComVisible(true) ]
  public enum DisplayMode
  {
    /// <summary>
    /// Values are numbered from zero in declaration order, and the type is visible to COM, so new
    /// modes go at the end.
    /// </summary>
    Wire,				// draw object as wireframe
    Flat,				// draw object solid with flat lighting
    FlatTextured,			// draw textured faces with flat lighting
    GouraudTextured,			// draw textured faces with lighting
    HiddenLine,				// draw wireframe, hide back facing edges
    Inklined,				// draw in black&white with outlines
    /// <summary>
    /// Draws the scene with everything switched on.
    /// </summary>
    FullFeatured			// draw scene in its full complexity
  }

}
