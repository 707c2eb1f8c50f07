namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A line.
    /// </summary>
    [ComImport]
    [Guid("F505FB95-B0F4-5E87-A3A9-A5F49C108B89")]
    public interface IAcadLine : IAcadEntity
    {    }
}
