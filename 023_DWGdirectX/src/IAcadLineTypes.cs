namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The line types of a drawing; enumerates IAcadLineType.
    /// </summary>
    [ComImport]
    [Guid("9FB54445-D26D-5DCF-B790-1B712D7F13F8")]
    public interface IAcadLineTypes : System.Collections.IEnumerable
    {
        IAcadLineType Add(string Name);
    }
}
