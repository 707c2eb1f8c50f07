namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The blocks of a drawing, model and paper space first; enumerates AcadBlock.
    /// </summary>
    [ComImport]
    [Guid("FFD8C15F-7CBA-5CE9-BF5C-A861E25F1208")]
    public interface IAcadBlocks : IAcadObject, System.Collections.IEnumerable
    {
        int Count { get; }
    }
}
