/*
 * Panel orientation with explicit values Portrait = 1 and Landscape = 2, so the default value 0
 * matches neither.
 */
namespace Brivelin.CyAEC.Elements.RoofPanels
{
    public enum PanelOrientation
    {
        Portrait = 1,
        Landscape = 2
    }
}
