namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The open drawings of the application.
    /// </summary>
    [ComImport]
    [Guid("BD5B5507-8DFB-5255-B9E6-0386A72C1A19")]
    public interface AcadDocuments : IAcadDocuments
    {    }
}
