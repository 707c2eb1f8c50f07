namespace Brivelin.CyGUI.Controls.AlphaForms
{
    /// <summary>
    /// The type of animation.
    /// </summary>
    public enum FadeType
    {
        /// <summary>
        /// The fade in, start from transparent to opaque.
        /// </summary>
        FadeIn,

        /// <summary>
        /// The fade out, start from opaque to transparent.
        /// </summary>
        FadeOut
    }
}
