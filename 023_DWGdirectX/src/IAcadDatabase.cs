namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The database of a drawing.
    /// </summary>
    [ComImport]
    [Guid("CBE18B24-D994-595E-8E39-F54780626DA2")]
    public interface IAcadDatabase
    {
        IAcadBlocks Blocks { get; }

        IAcadLineTypes Linetypes { get; }
    }
}
