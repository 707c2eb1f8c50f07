namespace DWGdirectX
{
    /// <summary>
    /// Keyboard priority setting of the user preferences.
    /// </summary>
    public enum AcKeyboardPriority
    {
    }
}
