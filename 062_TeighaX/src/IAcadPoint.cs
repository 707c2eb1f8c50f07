namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A point; its coordinates are double[3].
    /// </summary>
    [ComImport]
    [Guid("870E782D-1C35-5CCC-B617-498EE0F5D3CA")]
    public interface IAcadPoint : IAcadEntity
    {
        object Coordinates { get; }
    }
}
