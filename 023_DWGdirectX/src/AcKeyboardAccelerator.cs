namespace DWGdirectX
{
    /// <summary>
    /// Keyboard accelerator setting of the user preferences.
    /// </summary>
    public enum AcKeyboardAccelerator
    {
    }
}
