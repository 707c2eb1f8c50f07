namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The drawing server's application object.
    /// </summary>
    [ComImport]
    [Guid("AC74D9A7-59BA-5248-8C7F-C4B6F801A234")]
    public interface AcadApplication : IAcadApplication
    {    }
}
