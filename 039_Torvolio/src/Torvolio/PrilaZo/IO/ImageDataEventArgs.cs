namespace Torvolio.PrilaZo.IO
{
    using System;

    /// <summary>
    /// This class implements the ImageDataEventArgs class. Instances of
    /// this class are passed with the LoadProgress events of the
    /// IImage instance.
    /// </summary>
    public class ImageDataEventArgs : EventArgs
    {
        #region Constructors

        /// <summary>
        /// Initializes a new ImageDataEventArgs instance.
        /// </summary>
        /// <param name="filePath">The path to the image file.</param>
        /// <param name="imageData">An empty imae data instance.</param>
        public ImageDataEventArgs(string filePath, ImageData imageData)
        {
            this.filePath = filePath;
            this.imageData = imageData;
        }

        #endregion Constructors

        #region Fields

        private string filePath;
        private ImageData imageData;

        #endregion Fields

        #region Properties

        /// <summary>
        /// Gets or sets the file path of the image.
        /// </summary>
        public string FilePath
        {
            get { return filePath; }
            set { filePath = value; }
        }

        /// <summary>
        /// Gets or sets the image data.
        /// </summary>
        public ImageData ImageData
        {
            get { return imageData; }
            set { imageData = value; }
        }

        #endregion Properties
    }
}
