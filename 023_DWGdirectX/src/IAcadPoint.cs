namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A point.
    /// </summary>
    [ComImport]
    [Guid("0ADE2418-2120-50E6-BC59-04649B91B6CB")]
    public interface IAcadPoint : IAcadEntity
    {    }
}
