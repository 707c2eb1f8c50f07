namespace Torvolio.CyGUI.Controls
{
    using System.Drawing;

    /// <summary>
    /// Provides an item that consists of an image and a text.
    /// </summary>
    public class ImageComboBoxItem : IImageComboBoxItem
    {
        #region Ctor

        /// <summary>
        /// Creates a new <see cref="ImageComboBoxItem"/>.
        /// </summary>
        public ImageComboBoxItem() : this(string.Empty, null, null)
        {
        }

        /// <summary>
        /// Creates a new <see cref="ImageComboBoxItem"/>.
        /// </summary>
        /// <param name="text">
        /// Text of this item.
        /// </param>
        /// <param name="image">
        /// Image of this item.
        /// </param>
        public ImageComboBoxItem(string text, Image image) : this(text, image, null)
        {
        }

        /// <summary>
        /// Creates a new <see cref="ImageComboBoxItem"/>.
        /// </summary>
        /// <param name="text">
        /// Text of this item.
        /// </param>
        /// <param name="image">
        /// Image of this item.
        /// </param>
        /// <param name="tag">
        /// Tag-data of this item.
        /// </param>
        public ImageComboBoxItem(string text, Image image, object tag)
        {
            // Text and image may be null; the parameterless constructor stores an empty text and a
            // null image.
            this.m_text = text;
            this.m_image = image;
            this.m_tag = tag;
        }

        #endregion // Ctor

        #region Properties

        /// <summary>
        /// Text of this item.
        /// </summary>
        public string Text
        {
            get
            {
                return this.m_text;
            }
            set
            {
                this.m_text = value;
            }
        }

        /// <summary>
        /// Image of this item.
        /// </summary>
        public Image Image
        {
            get
            {
                // The image is stored as object, so this cast throws if m_image ever holds
                // something other than an Image.
                return (Image)this.m_image;
            }
            set
            {
                this.m_image = value;
            }
        }

        /// <summary>
        /// Tag-data of this item.
        /// </summary>
        public object Tag
        {
            get
            {
                return this.m_tag;
            }
            set
            {
                this.m_tag = value;
            }
        }

        #endregion // Properties

        #region Privates

        private string m_text;
        /// <summary>
        /// Image and tag are held as plain objects. Items never copy or dispose the image, so
        /// whoever supplies it keeps ownership.
        /// </summary>
        private object m_image;
        private object m_tag;

        #endregion // Privates
    }
}
