namespace DWGdirectX
{
    /// <summary>
    /// File format of SaveAs.
    /// </summary>
    public enum AcSaveAsType
    {
    }
}
