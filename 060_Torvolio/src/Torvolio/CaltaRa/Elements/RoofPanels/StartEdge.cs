using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Gibt an in welcher Ecke der erste Panel positional ausgerichtet sein sollte.
    /// </summary>
    public enum StartEdge
    {
        /// <summary>
        /// Explicit values 0 to 3; UpperLeft is the default value.
        /// </summary>
        UpperLeft = 0,
        UpperRight = 1,
        LowerLeft = 2,
        LowerRight = 3
    }
}
