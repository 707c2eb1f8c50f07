namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A filled 2D solid; its four corners are x,y,z triples in one double[].
    /// </summary>
    [ComImport]
    [Guid("2944983B-5756-5F55-A7A4-8B8B5DBAD864")]
    public interface IAcadSolid : IAcadEntity
    {
        object Coordinates { get; }
    }
}
