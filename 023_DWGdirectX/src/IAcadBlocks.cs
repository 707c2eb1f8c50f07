namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The blocks of a drawing; enumerates IAcadBlock.
    /// </summary>
    [ComImport]
    [Guid("1A51850E-0A7B-5CB8-B8EA-2878ED1F9BD9")]
    public interface IAcadBlocks : System.Collections.IEnumerable
    {
        IAcadBlock Add(object InsertionPoint, string Name);
    }
}
