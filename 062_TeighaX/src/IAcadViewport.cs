namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A viewport table entry of the drawing.
    /// </summary>
    [ComImport]
    [Guid("FC168622-F7C2-5897-990F-52FCAB8878DC")]
    public interface IAcadViewport : IAcadObject
    {    }
}
