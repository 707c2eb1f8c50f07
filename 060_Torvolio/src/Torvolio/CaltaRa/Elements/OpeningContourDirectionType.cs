/*
 * Depth modes for an opening contour, valued DepthDirectional = 0 to Infinite = 4.
 */
namespace Torvolio.CaltaRa.Elements
{
    public enum OpeningContourDirectionType
    {
        DepthDirectional,
        DepthCentered,
        InfinitePositive,
        InfiniteNegative,
        Infinite
    }
}
