namespace Torvolio.PrilaZo.IO
{
    /// <summary>
    /// This class implements a file type category.
    /// </summary>
    public class FileTypeCategory : IFileTypeCategory
    {
        #region Constructors

        /// <summary>Initializes a new file type category instance.</summary>
        /// <param name="categoryType">The category type.</param>
        /// <param name="fileType">The file type.</param>
        /// <param name="customFileTypeID">A custom file type.</param>
        public FileTypeCategory(FileTypeCategoryType categoryType, CyFileType fileType, int customFileTypeID)
        {
            this.categoryType = categoryType;
            customCategoryID = -1;
            localizedCategoryName = ResourceHelper.GetString(string.Format("strCategory{0}", categoryType));
            this.fileType = fileType;
            this.customFileTypeID = customFileTypeID;
            defaultPaths = new PathList();
            flags = FileTypeCategoryFlags.None;
        }

        /// <summary>Initializes a new file type category instance of category type custom.</summary>
        /// <param name="localizedCategoryName">A localized category name.</param>
        /// <param name="fileType">The file type.</param>
        /// <param name="customFileTypeID">A custom file type.</param>
        public FileTypeCategory(string localizedCategoryName, CyFileType fileType, int customFileTypeID)
        {
            categoryType = FileTypeCategoryType.Custom;
            customCategoryID = -1;
            this.localizedCategoryName = localizedCategoryName;
            this.fileType = fileType;
            this.customFileTypeID = customFileTypeID;
            defaultPaths = new PathList();
        }

        #endregion Constructors

        #region Static Members

        /// <summary>
        /// A value that is not inside the file type category enum.
        /// Returned by the IOManager.GetFileTypeCategoryFromFilename(string, string) and
        /// IOManager.GetFileTypeCategoryFromFilename(string) if the file is not found inside
        /// the registered path lists.
        /// </summary>
        public static IFileTypeCategory Unspecified = new FileTypeCategory("Unspecified", CyFileType.Object, -1);

        #endregion Static Members

        #region Fields

        private readonly PathList defaultPaths;
        private FileTypeCategoryFlags flags;
        private readonly FileTypeCategoryType categoryType;
        private int customCategoryID;
        private readonly string localizedCategoryName;
        private readonly CyFileType fileType;
        private readonly int customFileTypeID;

        #endregion Fields

        #region Properties

        /// <summary>Gets the category ID.</summary>
        public object CategoryID
        {
            get { return categoryType; }
        }

        /// <summary>Gets the custom category ID.</summary>
        public int CustomCategoryID
        {
            get { return customCategoryID; }
            set { customCategoryID = value; }
        }

        /// <summary>Gets the file type.</summary>
        public CyFileType FileType
        {
            get { return fileType; }
        }

        /// <summary>Gets the custom file type ID.</summary>
        public int CustomFileTypeID
        {
            get { return customFileTypeID; }
        }

        /// <summary>Gets the localized category name (i18n).</summary>
        public string LocalizedCategoryName
        {
            get { return localizedCategoryName; }
        }

        /// <summary>Gets the default PathList.</summary>
        public PathList DefaultPaths
        {
            get { return defaultPaths; }
        }

        /// <summary>Gets or sets the FileTypeCategory flags.</summary>
        public FileTypeCategoryFlags Flags
        {
            get { return flags; }
            set { flags = value; }
        }

        /// <summary>Gets the IORegister of this category.</summary>
        public IORegister IORegister
        {
            get
            {
                if (fileType == CyFileType.Custom)
                {
                    return IOManager.IORegistry[customFileTypeID];
                }

                return IOManager.IORegistry[fileType];
            }
        }

        /// <summary>Gets the category type.</summary>
        public FileTypeCategoryType CategoryType
        {
            get { return categoryType; }
        }

        #endregion Properties
    }
}
