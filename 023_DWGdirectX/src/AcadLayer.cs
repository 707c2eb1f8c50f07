namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A layer of the drawing.
    /// </summary>
    [ComImport]
    [Guid("D4210C93-B018-5936-9A58-75ABE0770384")]
    public interface AcadLayer : IAcadLayer
    {    }
}
