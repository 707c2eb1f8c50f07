namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A layer of the drawing.
    /// </summary>
    [ComImport]
    [Guid("DEA4EBCE-E9F4-5F52-99EE-E16B71AC84AB")]
    public interface AcadLayer : IAcadLayer
    {    }
}
