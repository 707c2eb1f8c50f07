/*
 * Holds one cached image with the name it was requested under and a holder count that ImageCache
 * raises and lowers under its own lock.
 */
namespace Torvolio.PrilaZo.Drawing
{
    /// <summary>
    /// A reference counted image that is held by the image cache.
    /// </summary>
    internal class cyIcadInternalCachedImage : ICachedImage
    {
        private readonly string m_fileName;
        private readonly System.Drawing.Image m_image;
        private int m_referenceCount;

        public cyIcadInternalCachedImage(string fileName, string filePath)
        {
            m_fileName = fileName;
            // ReadImageFromFile logs and returns null on failure, which GetImageRef checks before
            // caching.
            m_image = IconUtils.ReadImageFromFile(filePath);
        }

        /// <summary>
        /// Used for decoded chunk entries; the count starts at zero.
        /// </summary>
        internal cyIcadInternalCachedImage(string fileName, System.Drawing.Image image)
        {
            m_fileName = fileName;
            m_image = image;
        }

        public string FileName
        {
            get
            {
                return m_fileName;
            }
        }

        public System.Drawing.Image Image
        {
            get
            {
                return m_image;
            }
        }

        public int ReferenceCount
        {
            get
            {
                return m_referenceCount;
            }
            set
            {
                m_referenceCount = value;
            }
        }
    }
}
