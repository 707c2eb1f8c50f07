#region Using Directives

using System;
using System.Drawing;
using System.Windows.Forms;

#endregion // Using Directives

namespace Torvolio.CyGUI.Controls
{
    /// <summary>
    /// Provides a ComboBox that lets the user can select an item, that consists of an
    /// image and text. The user can insert every item that has the interface <see cref="IImageComboBoxItem"/>.
    /// </summary>
    /// <remarks>
    /// For example see <see cref="ImageComboBoxItem"/>.
    /// </remarks>
    public class ImageComboBox : ComboBox
    {
        #region Ctor

        /// <summary>
        /// Constructs an object of this class.
        /// </summary>
        public ImageComboBox() : base()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
            DrawMode      = DrawMode.OwnerDrawVariable;
        }

        #endregion

        #region Overrides and paint methods

        /// <summary>
        /// See base-class for a description.
        /// </summary>
        /// <param name="e">Event arguments (from base-class).</param>
        protected override void OnMeasureItem(MeasureItemEventArgs e)
        {
            base.OnMeasureItem(e);

            IImageComboBoxItem transpItem = null;
            // The bounds check guards against measure calls made while Items is being changed.
            if (e.Index >= 0 && e.Index < Items.Count)
            {
                transpItem = Items[e.Index] as IImageComboBoxItem;
            }

            // The size of this box should be the height of the embedded image,
            if (transpItem != null && transpItem.Image != null)
            {
                // The image gets a margin above and below; for example a 16-pixel image gives
                // 2*2+16 = 20 pixels. Items without an image keep the base height.
                e.ItemHeight = 2 * IMAGE_Y_OFFSET + transpItem.Image.Height;
            }
        }

        /// <summary>
        /// See base-class for a description.
        /// </summary>
        /// <param name="e">Event arguments (from base-class).</param>
        protected override void OnDrawItem(DrawItemEventArgs e) 
        {
            // The background is drawn first so the selection highlight lies under the image and
            // text.
            e.DrawBackground();

            IImageComboBoxItem downloadListBoxItem = null;
            if (e.Index >= 0 && e.Index < Items.Count)
            {
                downloadListBoxItem = Items[e.Index] as IImageComboBoxItem;
            }

            // Items that don't implement IImageComboBoxItem get only the background and no text.
            if (downloadListBoxItem != null) // are we painting a normal item?
            {
                Rectangle bounds = new Rectangle(e.Bounds.Location, e.Bounds.Size);
                // This is the position where we can write our text
                if (downloadListBoxItem.Image != null)
                {
                    // Offsetting moves the left and top edges in, and the width and height are cut
                    // by the same amount so the right and bottom edges stay put.
                    bounds.Offset(IMAGE_X_OFFSET, IMAGE_Y_OFFSET);
                    // Include the space in the width/height
                    bounds.Width   -= IMAGE_X_OFFSET;
                    bounds.Height  -= IMAGE_Y_OFFSET;

                    // We first need to draw the background and the embedded image
                    e.Graphics.DrawImage( downloadListBoxItem.Image,
                        bounds.Left,bounds.Top,
                        downloadListBoxItem.Image.Width,
                        downloadListBoxItem.Image.Height);
                    
                    // Now we calculate the number of chars to show in the next line, so it
                    // will break at a space-character (if there is a space)
                    SizeF textSize      = e.Graphics.MeasureString(downloadListBoxItem.Text,e.Font);
                    // This is the width left for text beside the image, e.g. 200 - 16 - 2 = 182
                    // pixels.
                    int textWidth       = e.Bounds.Size.Width - downloadListBoxItem.Image.Width - IMAGE_X_OFFSET;
                    // This estimates wrapped lines; for example 300 pixels of text in 182 pixels
                    // gives 300/182 = 1, plus 1, so 2 lines.
                    int numLines        = (int)(textSize.Width/textWidth)+1;
                    // The text block is centred on the image's middle, but it is never moved up by
                    // more than IMAGE_Y_OFFSET, so tall text starts at the item's top edge. For
                    // example a 16-pixel image with two 13-pixel lines gives 8 - 13 = -5, clamped
                    // to -2.
                    int newYOffset      = Torvolio.CyMath.Util.Max(
                        (int)(0.5F * (downloadListBoxItem.Image.Height) - (numLines*(0.5F *textSize.Height))),
                        -IMAGE_Y_OFFSET);
                    bounds.Offset(downloadListBoxItem.Image.Width + IMAGE_X_OFFSET,newYOffset);
                    bounds.Width  -= downloadListBoxItem.Image.Width + IMAGE_X_OFFSET;
                    bounds.Height -= newYOffset;
                        
                    // After that we can write the text
                    using (Brush textBrush = new SolidBrush(e.ForeColor))
                    {
                        e.Graphics.DrawString(
                            downloadListBoxItem.Text, e.Font, 
                            textBrush, bounds);
                    }
                }
                else 
                {
                    // In this case we only draw the text
                    using (Brush textBrush = new SolidBrush(e.ForeColor))
                    {
                        e.Graphics.DrawString(downloadListBoxItem.Text,e.Font,
                            textBrush,bounds);
                    }
                }
            }
            // The base call raises the DrawItem event after the default painting.
            base.OnDrawItem(e);
        }

        #endregion
        
        #region Private offsets
        
        // The offset of the background-image.
        private const int IMAGE_X_OFFSET = 2;
        // The offset of the background-image.
        private const int IMAGE_Y_OFFSET = 2;
        
        #endregion // Privates
    }
}
