/*
 * Reads an open drawing over COM: its name, layers and blocks, and closes it.
 */
namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An open drawing.
    /// </summary>
    [ComImport]
    [Guid("0EB7C021-F881-58B4-8442-BB43098D1720")]
    public interface IAcadDocument
    {
        AcadLayers Layers { get; }

        AcadBlocks Blocks { get; }

        string Name { get; }

        /// <summary>
        /// Both arguments are object, so they pass as COM variants.
        /// </summary>
        void Close(object SaveChanges, object FileName);
    }
}
