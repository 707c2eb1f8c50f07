namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A drawable object of the drawing.
    /// </summary>
    [ComImport]
    [Guid("87DC4A12-06C8-56A4-92F6-DF5C1DAECF49")]
    public interface IAcadEntity : IAcadObject
    {
        IAcadAcCmColor TrueColor { get; }

        string Layer { get; }

        bool Visible { get; }
    }
}
