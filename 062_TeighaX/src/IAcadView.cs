namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A named view of the drawing.
    /// </summary>
    [ComImport]
    [Guid("8452B930-6543-5BE4-952D-465A7E4BC7FD")]
    public interface IAcadView : IAcadObject
    {    }
}
