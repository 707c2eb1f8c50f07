namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An open drawing.
    /// </summary>
    [ComImport]
    [Guid("DF7172D1-6610-5127-9024-C4FC9676165F")]
    public interface AcadDocument : IAcadDocument
    {    }
}
