namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Drawing;
    using System.IO;

    /// <summary>
    /// The description file of a catalog folder ("&lt;folder&gt;.path" beside the folder): a
    /// Torvolio file with the signature "PATH" whose preview chunk holds the folder's image and,
    /// as its logical name, the name the catalog shows for the folder.
    /// </summary>
    public class PathFile : TorvolioFile
    {
        public PathFile()
        {
            this.Header.Signature = TorvolioChunkIDs.CYG_CHUNK_ID_PATH_FILEHEAD;
        }

        /// <summary>Creates a file with the name and the image passed (the image is used, not copied).</summary>
        public PathFile(string name, Image image)
            : this()
        {
            this.name = name;
            this.image = image;
        }

        /// <summary>Gets or sets the name shown for the folder.</summary>
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        /// <summary>Gets or sets the image shown for the folder; the file disposes it.</summary>
        public Image Image
        {
            get { return this.image; }
            set { this.image = value; }
        }

        /// <summary>
        /// Returns the name and the image of a path file (the folder's name when the file holds
        /// none), or null when the file cannot be read as one.
        /// </summary>
        public static PreviewInfo CreatePreviewInfo(string file)
        {
            using (PathFile pathFile = new PathFile())
            {
                if (!pathFile.Read(file))
                {
                    return null;
                }

                // The image goes over to the preview info, which disposes it.
                Image image = pathFile.image;
                pathFile.image = null;
                return new PreviewInfo(string.IsNullOrEmpty(pathFile.name) ? Path.GetFileNameWithoutExtension(file) : pathFile.name, string.Empty, image);
            }
        }

        /// <summary>Reads the file; false when it is no path file.</summary>
        public override bool Read(string fileName)
        {
            if (!base.Read(fileName))
            {
                return false;
            }

            FileChunk chunk = this.LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_PREVIEW);
            if (chunk == null || this.Header.Signature != TorvolioChunkIDs.CYG_CHUNK_ID_PATH_FILEHEAD)
            {
                return false;
            }

            this.image = DecodePreviewChunk(chunk, out this.name);
            return true;
        }

        /// <summary>Writes the file.</summary>
        public override bool Write(string fileName)
        {
            this.Chunks.Clear();
            this.Chunks.Add(CreatePreviewChunk(this.image as Bitmap ?? new Bitmap(this.image), this.name));
            this.Header.Signature = TorvolioChunkIDs.CYG_CHUNK_ID_PATH_FILEHEAD;
            return base.Write(fileName);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.image != null)
            {
                this.image.Dispose();
                this.image = null;
            }

            base.Dispose(disposing);
        }

        private string name;
        private Image image;
    }
}
