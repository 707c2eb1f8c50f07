namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A block of the drawing.
    /// </summary>
    [ComImport]
    [Guid("768DE6D9-0F49-596B-BE8C-AEE8D88D8719")]
    public interface AcadBlock : IAcadBlock
    {    }
}
