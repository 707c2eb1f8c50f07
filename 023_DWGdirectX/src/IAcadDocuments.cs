namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The open drawings of the application.
    /// </summary>
    [ComImport]
    [Guid("CC128378-AC09-5BE9-81A5-BFFF5E46E979")]
    public interface IAcadDocuments : System.Collections.IEnumerable
    {
        AcadDocument Add(object TemplateName);
    }
}
