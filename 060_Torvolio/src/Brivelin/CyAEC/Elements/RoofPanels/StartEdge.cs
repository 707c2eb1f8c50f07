/*
 * Names the four corners, upper or lower and left or right, used as a start edge.
 */
namespace Brivelin.CyAEC.Elements.RoofPanels
{
    public enum StartEdge
    {
        UpperLeft,
        UpperRight,
        LowerLeft,
        LowerRight
    }
}
