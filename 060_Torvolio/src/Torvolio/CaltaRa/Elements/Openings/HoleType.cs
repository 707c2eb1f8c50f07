using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.CaltaRa.Elements.Openings
{
    /// <summary>
    /// Element the hole is cut into.
    /// </summary>
    public enum HoleType
    {
        Wall,
        Ceiling,
        // named by the ACP loader
        Openable,
        // The callers name these; each has its own value.
        ClassicHole, Standard,
    }
}
