namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The host object of the drawing server; made by the ProgId TeighaX.OdaHostApp.
    /// </summary>
    [ComImport]
    [Guid("0C6C4936-0094-571A-AF4E-E6C130BD51C2")]
    public interface IOdaHostApp3
    {
        AcadApplication Application { get; }
    }
}
