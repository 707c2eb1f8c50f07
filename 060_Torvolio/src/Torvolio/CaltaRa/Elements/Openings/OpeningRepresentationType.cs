using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.CaltaRa.Elements.Openings
{
    /// <summary>
    /// How an opening is shown: the default way, as an object mesh or as an object symbol.
    /// </summary>
    public enum OpeningRepresentationType
    {
        Default,
        ObjectMesh,
        ObjectSymbol,
        // named by the ACP loader
        Object,
    }
}
