namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.IO;
    using System.Windows.Forms;
    using Torvolio.PrilaZo.Configuration;

    /// <summary>
    /// The registry of the file types the program reads and writes (<see cref="IORegistry"/>),
    /// of the catalog categories (<see cref="IOCategories"/>), and the places they are
    /// remembered in the user configuration (last used and favourite folders).
    /// </summary>
    public static class IOManager
    {
        private const string MRUPathsCategoryName = "MRUPaths";
        private const string FavPathsCategoryName = "FavPaths";

        private static readonly IORegisterCollection ioRegistry = new IORegisterCollection();
        private static readonly FileTypeCategoryCollection ioCategories = new FileTypeCategoryCollection();
        private static bool isInitialized = false;

        static IOManager()
        {
            // The built-in categories of the catalog.
            ioCategories.Add(new FileTypeCategory(FileTypeCategoryType.Backgrounds, CyFileType.Image, -1));
            ioCategories.Add(new FileTypeCategory(FileTypeCategoryType.NormalMaps, CyFileType.Image, -1));
            ioCategories.Add(new FileTypeCategory(FileTypeCategoryType.Images, CyFileType.Image, -1));
            ioCategories.Add(new FileTypeCategory(FileTypeCategoryType.Texture, CyFileType.Texture, -1));
        }

        /// <summary>Gets the registers of all file types.</summary>
        public static IORegisterCollection IORegistry
        {
            get { return ioRegistry; }
        }

        /// <summary>Gets the catalog categories.</summary>
        public static FileTypeCategoryCollection IOCategories
        {
            get { return ioCategories; }
        }

        /// <summary>Tells whether <see cref="Initialize"/> has run.</summary>
        public static bool IsInitialized
        {
            get { return isInitialized; }
        }

        /// <summary>Makes the registers of all built-in file types and collects their file types.</summary>
        public static void Initialize()
        {
            foreach (CyFileType fileType in Enum.GetValues(typeof(CyFileType)))
            {
                if (fileType != CyFileType.Custom && fileType != CyFileType.Unknown)
                {
                    IORegister register = ioRegistry[fileType];
                }
            }

            UpdateSupportedFileTypes();
            isInitialized = true;
        }

        /// <summary>Collects the file types of every register anew (after loaders or writers were added).</summary>
        public static void UpdateSupportedFileTypes()
        {
            foreach (IORegister register in ioRegistry)
            {
                register.UpdateSupportedFileTypes();
            }
        }

        /// <summary>Tells whether a Torvolio file loader of any register has the signature passed.</summary>
        public static bool IsRegisteredSignature(FourCC signature)
        {
            foreach (IORegister register in ioRegistry)
            {
                if (register.HasSignature(signature))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>Returns the first loader of any register that reads the file (or extension) passed, or null.</summary>
        public static ILoader FindLoaderByExtension(string fileNameOrExtension)
        {
            foreach (IORegister register in ioRegistry)
            {
                ILoader loader = register.FindLoaderByExtension(fileNameOrExtension);
                if (loader != null)
                {
                    return loader;
                }
            }

            return null;
        }

        /// <summary>Returns the first writer of any register that writes the file (or extension) passed, or null.</summary>
        public static IWriter FindWriterByExtension(string fileNameOrExtension)
        {
            foreach (IORegister register in ioRegistry)
            {
                IWriter writer = register.FindWriterByExtension(fileNameOrExtension);
                if (writer != null)
                {
                    return writer;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the loader for the first pattern ("*.ext") of a file dialog filter
        /// ("Description|*.ext1;*.ext2") that a loader reads, or null.
        /// </summary>
        public static ILoader FindLoaderByFilter(string filter)
        {
            if (string.IsNullOrEmpty(filter))
            {
                return null;
            }

            string[] parts = filter.Split('|');
            for (int i = (parts.Length > 1 ? 1 : 0); i < parts.Length; i += (parts.Length > 1 ? 2 : 1))
            {
                foreach (string pattern in parts[i].Split(';', ','))
                {
                    string extension = IORegister.GetExtension(pattern.Trim());
                    if (extension.Length > 1 && extension != ".*")
                    {
                        ILoader loader = FindLoaderByExtension(extension);
                        if (loader != null)
                        {
                            return loader;
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the built-in file type whose loaders read the file passed;
        /// <see cref="CyFileType.Custom"/> when only an added register reads it, else
        /// <see cref="CyFileType.Unknown"/>.
        /// </summary>
        public static CyFileType GetTypeOfFile(string fileName)
        {
            // Scene node and mesh data files are named by these types first: the registers of the
            // wider kinds (meshes, object groups) read them too. The catalog names railing and fence files
            // by the types of its own.
            foreach (CyFileType fileType in new[] { CyFileType.SceneNode, CyFileType.MeshData, CyFileType.cyRailing, CyFileType.cyFence })
            {
                if (ioRegistry[fileType].IsSupportedFileType(fileName))
                {
                    return fileType;
                }
            }

            bool custom = false;
            foreach (int id in ioRegistry.FileTypeIDs)
            {
                if (ioRegistry[id].IsSupportedFileType(fileName))
                {
                    if (id != (int)CyFileType.Custom && id != (int)CyFileType.Any && Enum.IsDefined(typeof(CyFileType), id))
                    {
                        return (CyFileType)id;
                    }

                    custom |= !Enum.IsDefined(typeof(CyFileType), id);
                }
            }

            return custom ? CyFileType.Custom : CyFileType.Unknown;
        }

        /// <summary>Tells whether a file can be made in the folder (or in the folder of the file) passed.</summary>
        public static bool IsDirWriteable(string path)
        {
            return IsDirWriteable(path, false, null);
        }

        /// <summary>As <see cref="IsDirWriteable(string)"/>; with <paramref name="showMessage"/> the user is told when not.</summary>
        public static bool IsDirWriteable(string path, bool showMessage)
        {
            return IsDirWriteable(path, showMessage, null);
        }

        /// <summary>As <see cref="IsDirWriteable(string, bool)"/>, the message shown over <paramref name="owner"/>.</summary>
        public static bool IsDirWriteable(string path, bool showMessage, IWin32Window owner)
        {
            bool writeable = false;

            try
            {
                string directory = Directory.Exists(path) ? path : Path.GetDirectoryName(path);
                if (!string.IsNullOrEmpty(directory) && Directory.Exists(directory))
                {
                    string testFile = Path.Combine(directory, Guid.NewGuid().ToString("N") + ".tmp");
                    using (FileStream stream = new FileStream(testFile, FileMode.CreateNew, FileAccess.Write, FileShare.None, 1, FileOptions.DeleteOnClose))
                    {
                        stream.WriteByte(0);
                    }

                    writeable = true;
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, "IsDirWriteable", ex.Message, LoggingType.Information);
            }

            if (!writeable && showMessage)
            {
                MessageBox.Show(owner, ResourceHelper.GetString("msgNoWriteAccessMessage"), ResourceHelper.GetString("msgNoWriteAccessCaption"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            return writeable;
        }

        /// <summary>Reads the last used folder of every file type from the category "MRUPaths" of <paramref name="category"/>.</summary>
        public static void LoadMRUPaths(CyConfigCategory category)
        {
            CyConfigCategory mruCategory = category.Categories[MRUPathsCategoryName];
            if (mruCategory == null)
            {
                return;
            }

            foreach (int id in ioRegistry.FileTypeIDs)
            {
                string path = mruCategory.GetValue(GetRegisterKey(id), string.Empty);
                if (!string.IsNullOrEmpty(path))
                {
                    ioRegistry[id].DefaultPaths.LastUsedPath = path;
                }
            }
        }

        /// <summary>Writes the last used folder of every file type to the category "MRUPaths" of <paramref name="category"/>.</summary>
        public static void WriteMRUPaths(CyConfigCategory category)
        {
            CyConfigCategory mruCategory = category.Categories[MRUPathsCategoryName, true];

            foreach (int id in ioRegistry.FileTypeIDs)
            {
                string path = ioRegistry[id].DefaultPaths.LastUsedPath;
                if (!string.IsNullOrEmpty(path))
                {
                    mruCategory.SetValue(GetRegisterKey(id), path);
                }
            }
        }

        /// <summary>Reads the favourite folders of every file type from the category "FavPaths" of <paramref name="category"/>.</summary>
        public static void LoadFavPaths(CyConfigCategory category)
        {
            CyConfigCategory favCategory = category.Categories[FavPathsCategoryName];
            if (favCategory == null)
            {
                return;
            }

            foreach (int id in ioRegistry.FileTypeIDs)
            {
                CyConfigCategory typeCategory = favCategory.Categories[GetRegisterKey(id)];
                if (typeCategory == null)
                {
                    continue;
                }

                PathList favPaths = ioRegistry[id].FavPaths;
                foreach (CyConfigOption option in typeCategory.Options)
                {
                    string path = option.Value as string;
                    if (!string.IsNullOrEmpty(path) && !favPaths.ContainsPath(path))
                    {
                        favPaths.AddPath(path);
                    }
                }
            }
        }

        /// <summary>Writes the favourite folders of every file type to the category "FavPaths" of <paramref name="category"/>.</summary>
        public static void WriteFavPaths(CyConfigCategory category)
        {
            CyConfigCategory favCategory = category.Categories[FavPathsCategoryName, true];

            foreach (int id in ioRegistry.FileTypeIDs)
            {
                PathList favPaths = ioRegistry[id].FavPaths;
                CyConfigCategory typeCategory = favCategory.Categories[GetRegisterKey(id), favPaths.Count > 0];
                if (typeCategory == null)
                {
                    continue;
                }

                typeCategory.Options.Clear();
                for (int i = 0; i < favPaths.Count; i++)
                {
                    typeCategory.SetValue("Path" + i, favPaths[i].Path);
                }
            }
        }

        /// <summary>The name a file type is stored under: its <see cref="CyFileType"/> name, or "Custom" and its ID.</summary>
        private static string GetRegisterKey(int fileTypeID)
        {
            if (Enum.IsDefined(typeof(CyFileType), fileTypeID))
            {
                return IORegisterCollection.TypeName((CyFileType)fileTypeID);
            }

            return "Custom" + fileTypeID;
        }
    }
}
