namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The layers of a drawing; enumerates AcadLayer.
    /// </summary>
    [ComImport]
    [Guid("6AB2A9AB-778A-58BA-BDCC-B10C912682D7")]
    public interface IAcadLayers : IAcadObject, System.Collections.IEnumerable
    {
        int Count { get; }
    }
}
