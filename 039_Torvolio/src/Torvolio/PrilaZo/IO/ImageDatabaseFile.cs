namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;

    /// <summary>
    /// The image database file of a catalog folder ("images.dat"): a Torvolio file with the
    /// signature "IDBF" whose chunk "IMDB" holds the serialized <see cref="ImageDatabase"/>, the
    /// <see cref="ImageData"/> of the folder's images keyed by their lower-case file names.
    /// </summary>
    public class ImageDatabaseFile : TorvolioFile
    {
        /// <summary>The name of the image database file of a folder.</summary>
        public const string DefaultFileName = "images.dat";

        public ImageDatabaseFile()
            : this(new ImageDatabase())
        {
        }

        /// <summary>Creates the database of a folder with an entry for each image file in it.</summary>
        public ImageDatabaseFile(string folderPath)
            : this(new ImageDatabase())
        {
            this.Update(folderPath);
        }

        /// <summary>Creates a file for the database passed (which is used, not copied).</summary>
        public ImageDatabaseFile(ImageDatabase imageDatabase)
        {
            this.imageDatabase = imageDatabase;
            this.Header.Signature = TorvolioChunkIDs.CYG_CHUNK_ID_IMDB_FILEHEAD;
        }

        /// <summary>Gets the database.</summary>
        public ImageDatabase ImageDatabase
        {
            get { return this.imageDatabase; }
        }

        /// <summary>
        /// Adds an entry, named after the file, for each image file of the folder that has none;
        /// an image file is one a loader of <see cref="CyFileType.Image"/> reads.
        /// </summary>
        public void Update(string folderPath)
        {
            if (string.IsNullOrEmpty(folderPath) || !Directory.Exists(folderPath))
            {
                return;
            }

            IORegister imageRegister = IOManager.IORegistry[CyFileType.Image];
            foreach (string file in Directory.GetFiles(folderPath))
            {
                string key = Path.GetFileName(file).ToLower();
                if (!this.imageDatabase.ContainsKey(key) && imageRegister.IsSupportedFileType(file))
                {
                    this.imageDatabase.Add(key, new ImageData(Path.GetFileNameWithoutExtension(file)));
                }
            }
        }

        /// <summary>Reads the file; false when it is no image database file.</summary>
        public override bool Read(string fileName)
        {
            if (!base.Read(fileName))
            {
                return false;
            }

            FileChunk chunk = this.LocateChunk(TorvolioChunkIDs.CYG_CHUNK_ID_IMAGEDB);
            if (chunk == null || this.Header.Signature != TorvolioChunkIDs.CYG_CHUNK_ID_IMDB_FILEHEAD)
            {
                return false;
            }

            try
            {
                using (MemoryStream stream = new MemoryStream(chunk.ChunkData))
                {
                    this.imageDatabase = (ImageDatabase)Serialization.Util.DefaultFormatter.Deserialize(stream);
                }

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "Read(string)", ex, LoggingType.ExceptionCaught);
                return false;
            }
        }

        /// <summary>Writes the file.</summary>
        public override bool Write(string fileName)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                Serialization.Util.DefaultFormatter.Serialize(stream, this.imageDatabase);
                this.Chunks.Clear();
                this.Chunks.Add(new FileChunk(TorvolioChunkIDs.CYG_CHUNK_ID_IMAGEDB, stream.ToArray()));
            }

            this.Header.Signature = TorvolioChunkIDs.CYG_CHUNK_ID_IMDB_FILEHEAD;
            return base.Write(fileName);
        }

        private ImageDatabase imageDatabase;
    }
}
