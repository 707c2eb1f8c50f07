namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The DXF data filer of the drawing server; made by the ProgId TeighaX.OdaBagFiler.
    /// </summary>
    [ComImport]
    [Guid("8C0C6441-E15D-5D70-A2CF-16C2E28CCE85")]
    public interface OdaBagFiler : IOdaBagFiler
    {    }
}
