namespace Torvolio.PrilaZo.IO
{
    using System.Drawing;
    using System.IO;

    /// <summary>
    /// The older, read-only description file of a catalog folder ("&lt;folder&gt;.dir" beside
    /// the folder), a Torvolio file whose preview chunk holds the folder's image and, as its
    /// logical name, the name the catalog shows for the folder. New descriptions are written as
    /// <see cref="PathFile"/>.
    /// </summary>
    public static class DirFile
    {
        /// <summary>
        /// Returns the name and the image of a dir file (the folder's name when the file holds
        /// none), or null when the file holds no preview.
        /// </summary>
        public static PreviewInfo CreatePreviewInfo(string file)
        {
            string logicalName;
            Bitmap image = TorvolioFile.ExtractPreview(file, out logicalName);
            if (image == null)
            {
                return null;
            }

            return new PreviewInfo(string.IsNullOrEmpty(logicalName) ? Path.GetFileNameWithoutExtension(file) : logicalName, string.Empty, image);
        }
    }
}
