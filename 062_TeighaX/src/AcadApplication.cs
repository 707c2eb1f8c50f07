namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The drawing server's application object.
    /// </summary>
    [ComImport]
    [Guid("D8B54F1F-4C6B-5B91-9B2E-BC11AF60E849")]
    public interface AcadApplication : IAcadApplication
    {    }
}
