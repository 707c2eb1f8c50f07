using System.Drawing;

namespace Brivelin.CyGUI.Controls
{
    /// <summary>
    /// Interface for items to appear on an <see cref="ImageComboBox"/>.
    /// </summary>
    public interface IImageComboBoxItem
    {
        /// <summary>
        /// The text that should display when this item is selected.
        /// </summary>
        string Text { get; }

        /// <summary>
        /// The image to display when this item is selected.
        /// </summary>
        Image Image { get; }
    }
}
