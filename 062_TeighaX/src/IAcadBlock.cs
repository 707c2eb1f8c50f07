namespace TeighaX
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// A block: a named list of entities; enumerates its entities.
    /// </summary>
    [ComImport]
    [Guid("E7074696-D516-5FC1-A006-D4BEA0B0AC25")]
    public interface IAcadBlock : IAcadObject, System.Collections.IEnumerable
    {
        string Name { get; }

        object Origin { get; }

        int Count { get; }
    }
}
