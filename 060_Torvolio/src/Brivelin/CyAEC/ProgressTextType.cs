/*
 * Three categories of progress text: Common, Element and ClippingElement.
 */
namespace Brivelin.CyAEC
{
    public enum ProgressTextType
    {
        Common,
        Element,
        ClippingElement
    }
}
