namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A drawable object of the drawing.
    /// </summary>
    [ComImport]
    [Guid("71B6E81F-D2A2-565C-A94F-0EAEC8902979")]
    public interface AcadEntity : IAcadEntity
    {    }
}
