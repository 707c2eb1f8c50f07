namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The host object of the drawing server; made by the ProgId TeighaX.OdaHostApp.
    /// </summary>
    [ComImport]
    [Guid("25182F5D-0546-5845-8A13-2FB51DBEDA56")]
    public interface OdaHostApp : IOdaHostApp3
    {    }
}
