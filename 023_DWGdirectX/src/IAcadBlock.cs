namespace DWGdirectX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A block: a named list of entities.
    /// </summary>
    [ComImport]
    [Guid("10532E55-720C-5A4F-B648-47BFD46A5442")]
    public interface IAcadBlock : System.Collections.IEnumerable
    {
        string Name { get; }

        IAcadLine AddLine(object StartPoint, object EndPoint);
    }
}
