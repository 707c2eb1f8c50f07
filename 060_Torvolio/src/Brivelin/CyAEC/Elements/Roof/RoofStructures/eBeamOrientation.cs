/*
 * Internal set of five beam orientation modes: global, right_angeled and three vertikal variants.
 */
namespace Brivelin.CyAEC.Elements.Roof.RoofStructures
{
    internal enum eBeamOrientation
    {
        global,
        right_angeled,
        vertikal_full_cut,
        vertikal_middle_cut,
        vertikal_not_cut
    }
}
