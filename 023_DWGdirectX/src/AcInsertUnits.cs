namespace DWGdirectX
{
    /// <summary>
    /// Insertion units of the user preferences.
    /// </summary>
    public enum AcInsertUnits
    {
    }
}
