namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The open drawings of the application.
    /// </summary>
    [ComImport]
    [Guid("48B71C20-4EB5-51D6-83E4-92359F857E71")]
    public interface AcadDocuments : IAcadDocuments
    {    }
}
