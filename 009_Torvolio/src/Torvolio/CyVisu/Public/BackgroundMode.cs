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
    NoBackground,			// only clear to the background color, draw nothing over it
    // The 3D view's background buttons: 003_TorvolioZenlaFen/src/MDIParent.ToolClickCommands.cs sets the BACKGROUND_ names
    // and 003's MDIParent.cs shows the same buttons (BackColor, BackGradient, BackPic, BackPicTile, BackPicCenter,
    // BackPicEnvironment) checked for Color, Gradient and the Bitmap names; the Brivelin window
    // (002_BrivelinZenlaFen/src/MDIParent.Events.cs) sets Color and Gradient from BackColor and BackGradient.
    Color = 7,
    BACKGROUND_COLOR = Color,
    Gradient = 8,
    BACKGROUND_GRADIENT = Gradient,
    BitmapUC = 9,
    BACKGROUND_STANDARD = BitmapUC,
    BitmapTile = 10,
    BACKGROUND_TILE = BitmapTile,
    BitmapCenter = 11,
    BACKGROUND_IMAGE = BitmapCenter,
    BitmapEnvironment = 12,
    BACKGROUND_ENVIRONMENT = BitmapEnvironment,
    // named by the previews, catalog dialogs and view menu; each has its own value
    VerticalColor = 13,
    Simple,
    HighQuality,
    SolidColor,
    BottomBlueToCentralGreenToTopNight,
    BlackBackground,
    Backpic,
    Skydome,
    Horizontal,
    Chess
  }

}
