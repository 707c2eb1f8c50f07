namespace DWGdirectX
{
    /// <summary>
    /// Shortcut menu mode of the drawing area without selection.
    /// </summary>
    public enum AcDrawingAreaSCMDefault
    {
    }
}
