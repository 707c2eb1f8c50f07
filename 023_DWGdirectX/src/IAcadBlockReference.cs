namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// An insert of a block.
    /// </summary>
    [ComImport]
    [Guid("39350D71-3D1D-5D91-9510-6E52FB3A00D0")]
    public interface IAcadBlockReference : IAcadEntity
    {    }
}
