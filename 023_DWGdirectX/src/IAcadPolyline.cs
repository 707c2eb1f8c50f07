/*
 * COM view of a polyline entity; besides the common entity settings, it can be marked closed.
 */
namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A polyline.
    /// </summary>
    [ComImport]
    [Guid("EEEA77F2-2324-5020-9E67-1D068501DB4E")]
    public interface IAcadPolyline : IAcadEntity
    {
        bool Closed { get; set; }
    }
}
