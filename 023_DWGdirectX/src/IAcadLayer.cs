namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A layer table entry.
    /// </summary>
    [ComImport]
    [Guid("6E0400C0-B871-54FA-8A34-87E1EBE94D8C")]
    public interface IAcadLayer
    {
        string Name { get; }
    }
}
