namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The layers of a drawing; enumerates IAcadLayer.
    /// </summary>
    [ComImport]
    [Guid("25FC9D67-5BE2-545C-9C7B-8CEA90FBDF7E")]
    public interface IAcadLayers : System.Collections.IEnumerable
    {
        AcadLayer Add(string Name);
    }
}
