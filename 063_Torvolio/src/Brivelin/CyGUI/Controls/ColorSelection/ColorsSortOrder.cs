namespace Brivelin.CyGUI.Controls.ColorSelection
{
    /// <summary>
    /// Indicates how the colors in the parent color control are to be arranged.
    /// </summary>
    internal enum ColorsSortOrder
    {
        /// <summary>
        /// No sort order is specified. 
        /// </summary>
        None,

        /// <summary>
        /// Orders the color by lexicographical (null-culture) string comparison.
        /// </summary>
        Alphabetical,

        /// <summary>
        /// Orders the colors by decreasing saturation degree.
        /// </summary>
        HSB
    }
}
