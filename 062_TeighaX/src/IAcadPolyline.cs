namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A polyline; its coordinates are x,y,z triples in one double[].
    /// </summary>
    [ComImport]
    [Guid("DB2D7FEE-D27A-583E-9C84-4E033639F9F8")]
    public interface IAcadPolyline : IAcadEntity
    {
        object Coordinates { get; }

        bool Closed { get; }
    }
}
