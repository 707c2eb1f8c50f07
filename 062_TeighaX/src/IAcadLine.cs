namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A line; points are double[3].
    /// </summary>
    [ComImport]
    [Guid("21A09BBF-F64B-5B33-86BB-1437DEB543CC")]
    public interface IAcadLine : IAcadEntity
    {
        object StartPoint { get; }

        object EndPoint { get; }
    }
}
