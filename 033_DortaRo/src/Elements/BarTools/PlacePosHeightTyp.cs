/*
 * Horizontal and vertical placement choices for bars, each with a center option.
 */
namespace DortaRo.Elements.BarTools
{
    public enum ePlacePosTyp { left, center, right };
    public enum ePlacePosHeightTyp { top, center, bottom };
}
