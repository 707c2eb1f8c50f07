// Stand-in for Infragistics.Win.UIElementDrawParams: the standard glyph sets the option and check editors draw.
namespace Infragistics.Win
{
    public static class UIElementDrawParams
    {
        /// <summary>The glyphs of a standard radio button (the option set draws its items as radio buttons).</summary>
        public static readonly object StandardRadioButtonGlyphInfo = "StandardRadioButton";
    }
}
