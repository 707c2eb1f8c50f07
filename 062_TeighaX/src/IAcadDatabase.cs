namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The drawing database an object belongs to.
    /// </summary>
    [ComImport]
    [Guid("FDFA1644-080B-5D85-AFE3-2803FF3B6C92")]
    public interface IAcadDatabase
    {    }
}
