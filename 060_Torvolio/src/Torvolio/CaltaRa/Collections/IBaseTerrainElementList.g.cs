namespace Torvolio.CaltaRa.Collections
{
    public interface IBaseTerrainElementList : IBaseTerrainElementCollection
    {
        new int Capacity { get; set; }

        new bool IsFixedSize { get; }

        new bool IsReadOnly { get; }

        new bool IsUnique { get; set; }
    }
}
