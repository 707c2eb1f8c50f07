namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;

    /// <summary>
    /// Everything the program knows of one file type: its loaders and writers, the folders
    /// it is looked for in (<see cref="DefaultPaths"/>), the user's favourite folders and the
    /// file types the loaders can read (<see cref="LoadableFileTypes"/>, made by
    /// <see cref="UpdateSupportedFileTypes"/>). The registers are kept by <see cref="IOManager.IORegistry"/>.
    /// </summary>
    public class IORegister
    {
        public IORegister(string localizedFileTypeName)
        {
            this.localizedFileTypeName = localizedFileTypeName;
        }

        /// <summary>Gets the name of the file type shown to the user.</summary>
        public string LocalizedFileTypeName
        {
            get { return this.localizedFileTypeName; }
        }

        /// <summary>Gets the loaders of the file type.</summary>
        public LoaderList Loaders
        {
            get { return this.loaders; }
        }

        /// <summary>Gets the writers of the file type.</summary>
        public WriterList Writers
        {
            get { return this.writers; }
        }

        /// <summary>Gets the folders the files of the type are looked for in; the first is the default.</summary>
        public PathList DefaultPaths
        {
            get { return this.defaultPaths; }
        }

        /// <summary>Gets the user's favourite folders of the file type.</summary>
        public PathList FavPaths
        {
            get { return this.favPaths; }
        }

        /// <summary>Gets the file types the loaders read, as of the last <see cref="UpdateSupportedFileTypes"/>.</summary>
        public FileTypeDescriptionList LoadableFileTypes
        {
            get { return this.loadableFileTypes; }
        }

        /// <summary>Gets the file types the writers write, as of the last <see cref="UpdateSupportedFileTypes"/>.</summary>
        public FileTypeDescriptionList WritableFileTypes
        {
            get { return this.writableFileTypes; }
        }

        /// <summary>Gets or sets the format string that shows the details of a file of the type.</summary>
        public string FileDetailsFormat
        {
            get { return this.fileDetailsFormat; }
            set { this.fileDetailsFormat = value; }
        }

        /// <summary>Gets or sets the text shown for a file of the type that can't be read.</summary>
        public string UnknownFormat
        {
            get { return this.unknownFormat; }
            set { this.unknownFormat = value; }
        }

        /// <summary>Collects the file types of the loaders and of the writers anew.</summary>
        public void UpdateSupportedFileTypes()
        {
            FileTypeDescriptionList loadable = new FileTypeDescriptionList();
            foreach (ILoader loader in this.loaders)
            {
                if (loader != null && loader.SupportedFileTypes != null)
                {
                    loadable.AddRange(loader.SupportedFileTypes);
                }
            }

            FileTypeDescriptionList writable = new FileTypeDescriptionList();
            foreach (IWriter writer in this.writers)
            {
                if (writer != null && writer.SupportedFileTypes != null)
                {
                    writable.AddRange(writer.SupportedFileTypes);
                }
            }

            this.loadableFileTypes = loadable;
            this.writableFileTypes = writable;
        }

        /// <summary>Tells whether a loader of the type reads the file (or extension) passed.</summary>
        public bool IsSupportedFileType(string fileNameOrExtension)
        {
            return this.FindLoaderByExtension(fileNameOrExtension) != null;
        }

        /// <summary>Returns the first loader that reads the file (or extension) passed, or null.</summary>
        public ILoader FindLoaderByExtension(string fileNameOrExtension)
        {
            string extension = GetExtension(fileNameOrExtension);
            if (extension.Length == 0)
            {
                return null;
            }

            foreach (ILoader loader in this.loaders)
            {
                if (loader != null && loader.SupportedFileTypes != null && loader.SupportedFileTypes.IncludesExtension(extension))
                {
                    return loader;
                }
            }

            return null;
        }

        /// <summary>Returns the first writer that writes the file (or extension) passed, or null.</summary>
        public IWriter FindWriterByExtension(string fileNameOrExtension)
        {
            string extension = GetExtension(fileNameOrExtension);
            if (extension.Length == 0)
            {
                return null;
            }

            foreach (IWriter writer in this.writers)
            {
                if (writer != null && writer.SupportedFileTypes != null && writer.SupportedFileTypes.IncludesExtension(extension))
                {
                    return writer;
                }
            }

            return null;
        }

        /// <summary>Tells whether a loader of the type is a Torvolio file loader with the signature passed.</summary>
        public bool HasSignature(FourCC signature)
        {
            foreach (ILoader loader in this.loaders)
            {
                ITorvolioLoader torvolioLoader = loader as ITorvolioLoader;
                if (torvolioLoader != null && torvolioLoader.Signature == signature)
                {
                    return true;
                }
            }

            return false;
        }

        public override string ToString()
        {
            return this.localizedFileTypeName;
        }

        /// <summary>Returns the extension (".ext") of a file name, or the text itself when it is only an extension.</summary>
        internal static string GetExtension(string fileNameOrExtension)
        {
            if (string.IsNullOrEmpty(fileNameOrExtension))
            {
                return string.Empty;
            }

            try
            {
                return Path.GetExtension(fileNameOrExtension) ?? string.Empty;
            }
            catch (ArgumentException)
            {
                int dot = fileNameOrExtension.LastIndexOf('.');
                return dot >= 0 ? fileNameOrExtension.Substring(dot) : string.Empty;
            }
        }

        private readonly string localizedFileTypeName;
        private readonly LoaderList loaders = new LoaderList();
        private readonly WriterList writers = new WriterList();
        private readonly PathList defaultPaths = new PathList();
        private readonly PathList favPaths = new PathList();
        private FileTypeDescriptionList loadableFileTypes = new FileTypeDescriptionList();
        private FileTypeDescriptionList writableFileTypes = new FileTypeDescriptionList();
        private string fileDetailsFormat = string.Empty;
        private string unknownFormat = string.Empty;
    }
}
