namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An open drawing.
    /// </summary>
    [ComImport]
    [Guid("BCC4879F-E33C-56F0-B79C-677E86234FB4")]
    public interface AcadDocument : IAcadDocument
    {    }
}
