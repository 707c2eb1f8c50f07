namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A layer table entry.
    /// </summary>
    [ComImport]
    [Guid("4B3AA273-4D3F-58B6-91B1-54FA7B0459D2")]
    public interface IAcadLayer : IAcadObject
    {
        string Name { get; }
    }
}
