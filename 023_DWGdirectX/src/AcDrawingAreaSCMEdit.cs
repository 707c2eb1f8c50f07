namespace DWGdirectX
{
    /// <summary>
    /// Shortcut menu mode of the drawing area while editing.
    /// </summary>
    public enum AcDrawingAreaSCMEdit
    {
    }
}
