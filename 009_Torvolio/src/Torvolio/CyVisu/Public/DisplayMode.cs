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
    FullFeatured,			// draw scene in its full complexity
    // The 3D view's display buttons: 003_TorvolioZenlaFen/src/MDIParent.ToolClickCommands.cs sets these names where the Brivelin
    // window's twin handler (002_BrivelinZenlaFen/src/MDIParent.Events.cs) sets Inklined, FullFeatured and
    // HiddenLine, and 003's MDIParent.cs shows the DispWire, DispInklined and DispGTex buttons checked for
    // Wire, Inclined and TextureMapping.
    DISPLAY_WIREFRAME = Wire,
    DISPLAY_SHADEDWIREFRAME = Inklined,
    Inclined = Inklined,
    DISPLAY_FULLFEATURED = FullFeatured,
    DISPLAY_HIDDENLINE = HiddenLine,
    TextureMapping = 7,			// the DispGTex button's mode
    DISPLAY_GOURAUD = TextureMapping,
    Texture = TextureMapping,		// 002's DispGTex sets Texture
    // named by the previews, converter, catalog and view menu; each has its own value
    Smooth = 8,
    ShadedWired,
    SmoothShaded,
    Textured,
    Solid,
    Shaded,
    GouraudShaded,
    FlatShadedTextured,
    FlatShaded,
    WireFrame,
    HiddenWireFrame,
    Hidden,
    QuickFill,
    Lines,
    Filled,
    Transparent,
    GroundShadows
  }

}
