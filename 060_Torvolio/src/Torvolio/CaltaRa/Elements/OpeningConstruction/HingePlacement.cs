/*
 * Placement side, valued Left = 0 through Bottom = 3.
 */
namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    public enum HingePlacement
    {
        Left,
        Right,
        Top,
        Bottom
    }
}
