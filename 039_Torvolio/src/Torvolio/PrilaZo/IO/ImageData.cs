namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;

    /// <summary>
    /// What the program keeps of an image file of the catalog in its folder's image database
    /// ("images.dat", see <see cref="ImageDatabaseFile"/>): the name shown, the size it stands for
    /// in the model (in metres) and the guid its translations are kept under in the dictionary.
    /// </summary>
    [Serializable]
    public class ImageData : ICloneable
    {
        /// <summary>The size an image stands for when nothing else is known (one metre square).</summary>
        public const double DefaultSize = 1.0;

        public ImageData()
            : this(string.Empty)
        {
        }

        public ImageData(string name)
        {
            this.name = name;
            this.width = DefaultSize;
            this.height = DefaultSize;
            this.nameGuid = Guid.NewGuid();
        }

        public ImageData(ImageData source)
        {
            this.name = source.name;
            this.width = source.width;
            this.height = source.height;
            this.nameGuid = source.nameGuid;
        }

        /// <summary>Gets or sets the name shown.</summary>
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        /// <summary>Gets or sets the width the image stands for, in metres.</summary>
        public double Width
        {
            get { return this.width; }
            set { this.width = value; }
        }

        /// <summary>Gets or sets the height the image stands for, in metres.</summary>
        public double Height
        {
            get { return this.height; }
            set { this.height = value; }
        }

        /// <summary>Gets or sets the guid the translations of the name are kept under.</summary>
        public Guid NameGuid
        {
            get { return this.nameGuid; }
            set { this.nameGuid = value; }
        }

        public object Clone()
        {
            return new ImageData(this);
        }

        /// <summary>
        /// Reads the data of an image file from the image database of its folder. When the
        /// database has no entry for it, <paramref name="createIfMissing"/> gives new data named
        /// after the file, else null.
        /// </summary>
        public static ImageData ReadImageData(string filePath, bool createIfMissing)
        {
            if (string.IsNullOrEmpty(filePath))
            {
                return null;
            }

            string folder = Path.GetDirectoryName(filePath);
            string databasePath = string.IsNullOrEmpty(folder) ? ImageDatabaseFile.DefaultFileName : Path.Combine(folder, ImageDatabaseFile.DefaultFileName);
            string key = Path.GetFileName(filePath).ToLower();

            if (File.Exists(databasePath))
            {
                using (ImageDatabaseFile databaseFile = new ImageDatabaseFile())
                {
                    if (databaseFile.Read(databasePath) && databaseFile.ImageDatabase.ContainsKey(key))
                    {
                        return databaseFile.ImageDatabase[key];
                    }
                }
            }

            return createIfMissing ? new ImageData(Path.GetFileNameWithoutExtension(filePath)) : null;
        }

        private string name;
        private double width;
        private double height;
        private Guid nameGuid;
    }
}
