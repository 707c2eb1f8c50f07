// ---------------------------------------------------------------------
// Enumeration of background types
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System.Runtime.InteropServices;

  // @enum BackgroundMode
  [ComVisible(true)]
  public enum BackgroundMode
  {
    /// <summary>
    /// Values are numbered from zero in declaration order, so reordering them changes what COM
    /// clients see.
    /// </summary>
    SingleColor,			// draw entire scene with single color
    ImageStretch,			// draw background image, stretch to fill window
    ImageTile,				// draw background image, tile to fill window
    ImageCenter,			// draw background image centered within window
    ImageEnvMap,			// draw background image as environment map (sphere)
    /// <summary>
    /// Uses the TopColor, HighColor, LowColor and BottomColor of the renderer.
    /// </summary>
    GradientColors,			// draw simple color gradient
    NoBackground			// only clear to the background color, draw nothing over it
  }

}
