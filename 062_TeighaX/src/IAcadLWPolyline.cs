namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A lightweight polyline; its coordinates are x,y pairs in one double[].
    /// </summary>
    [ComImport]
    [Guid("66493D5E-7134-5CEA-8D97-0B8B7AF8BD51")]
    public interface IAcadLWPolyline : IAcadEntity
    {
        object Coordinates { get; }

        bool Closed { get; }
    }
}
