namespace Brivelin.CyGUI.Drawing
{
    /// <summary>
    /// Interface which should be implemented by any object who wants to
    /// intercept settings changes from <see cref="DrawingPropsEditor"/>.
    /// </summary>
    public interface IDrawingPropsTarget
    {
        /// <summary>
        /// Called when drawing props are supposed to be applied.
        /// </summary>
        /// <param name="flags">
        /// Which drawing props parameters should be applied by the target.
        /// </param>
        /// <param name="lineProps">
        /// All information about drawing line parameters.
        /// </param>
        /// <param name="fillProps">
        /// All information about drawing filling parameters.
        /// </param>
        void ApplyDrawingProps(ApplyDrawingPropsFlags flags,
                               LineProperties lineProps, 
                               FillProperties fillProps);
    }
}
