namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The blocks of a drawing.
    /// </summary>
    [ComImport]
    [Guid("A92E9829-5810-5A8D-99FE-A2EAEEA0BD80")]
    public interface AcadBlocks : IAcadBlocks
    {    }
}
