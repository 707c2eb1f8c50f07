namespace Torvolio.PlugIns.Converter
{
    /// <summary>
    /// Starting nodes; the numeric values are fixed explicitly.
    /// </summary>
    public enum RootNodes
    {
        Desktop = 0,
        ObjectCatalog = 1,
        UserObjects = 2,
        Root = 3,
    }
}
