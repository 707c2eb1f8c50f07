namespace DWGdirectX
{
    /// <summary>
    /// Shortcut menu mode of the drawing area during a command.
    /// </summary>
    public enum AcDrawingAreaSCMCommand
    {
    }
}
