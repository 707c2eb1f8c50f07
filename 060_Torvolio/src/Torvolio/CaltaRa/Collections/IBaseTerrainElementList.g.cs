namespace Torvolio.CaltaRa.Collections
{
    public partial interface IBaseTerrainElementList : IBaseTerrainElementCollection
    {
        new int Capacity { get; set; }

        new bool IsUnique { get; set; }
    }
}
