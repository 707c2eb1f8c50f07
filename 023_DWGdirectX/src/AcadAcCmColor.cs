namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A true colour.
    /// </summary>
    [ComImport]
    [Guid("9147DEB7-86B5-5AB9-9A25-7085828D76A3")]
    public interface AcadAcCmColor : IAcadAcCmColor
    {    }
}
