namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A line type table entry.
    /// </summary>
    [ComImport]
    [Guid("7A6ED532-598A-54BB-8E15-D9FFAAB17D57")]
    public interface IAcadLineType
    {
        string Name { get; }
    }
}
