/*
 * Describes one file type category: it pairs a category kind with a file type, an optional custom
 * file type ID, a localized display name, default paths and flags, and exposes them through
 * IFileTypeCategory. IORegister picks the registry entry by file type, or by the custom ID for
 * custom file types.
 */
using System;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CaltaRa
{
    /// <summary>
    /// Summary description for AECCategory.
    /// </summary>
    public class AECCategory : IFileTypeCategory
    {
        private readonly AECCategoryType _categoryType;
        /// <summary>
        /// Starts at -1 in every constructor and only changes through CustomCategoryID.
        /// </summary>
        private int _categoryID;
        private readonly string _name;
        private readonly CyFileType _fileType;
        /// <summary>
        /// -1 for built-in file types; only read when the file type is custom, see IORegister.
        /// </summary>
        private readonly int _fileTypeID;
        private readonly PathList _pathList;
        private FileTypeCategoryFlags _flags;

        public AECCategory(AECCategoryType categoryType, CyFileType fileType, int customFileTypeID)
        {
            _categoryType = categoryType;
            _categoryID = -1;
            // The resource key is built from the enum value, e.g. AECCategoryType.Custom gives the
            // key "strSubCategoryCustom".
            _name = ResourceHelper.GetString(string.Format("strSubCategory{0}", categoryType));
            _fileType = fileType;
            _fileTypeID = customFileTypeID;
            _pathList = new PathList();
            _flags = FileTypeCategoryFlags.None;
        }

        /// <summary>
        /// For categories of a built-in file type, which need no custom file type ID.
        /// </summary>
        public AECCategory(AECCategoryType categoryType, CyFileType fileType) : this(categoryType, fileType, -1)
        {
        }

        /// <summary>
        /// For a name that arrives already localized; the type is fixed to Custom, so CategoryID
        /// and CategoryType both report Custom.
        /// </summary>
        public AECCategory(string localizedSubCategoryName, CyFileType fileType, int customFileTypeID)
        {
            _categoryType = AECCategoryType.Custom;
            _categoryID = -1;
            _name = localizedSubCategoryName;
            _fileType = fileType;
            _fileTypeID = customFileTypeID;
            _pathList = new PathList();
        }

        #region IFileTypeCategory Members

        /// <summary>
        /// Returns the boxed category type, not the numeric custom category ID.
        /// </summary>
        public object CategoryID
        {
            get { return _categoryType; }
        }

        public int CustomCategoryID
        {
            get { return _categoryID; }
            set { _categoryID = value; }
        }

        public CyFileType FileType
        {
            get { return _fileType; }
        }

        public int CustomFileTypeID
        {
            get { return _fileTypeID; }
        }

        public string LocalizedCategoryName
        {
            get { return _name; }
        }

        public PathList DefaultPaths
        {
            get { return _pathList; }
        }

        public FileTypeCategoryFlags Flags
        {
            get { return _flags; }
            set { _flags = value; }
        }

        public IORegister IORegister
        {
            get
            {
                // Custom file types are looked up by the custom ID, e.g. CustomData with ID 7
                // reads IORegistry[7]; every other file type is looked up by its enum value.
                return _fileType == CyFileType.FileType_CustomType || _fileType == CyFileType.CustomData
                    ? IOManager.IORegistry[_fileTypeID]
                    : IOManager.IORegistry[_fileType];
            }
        }

        #endregion

        public AECCategoryType CategoryType
        {
            get { return _categoryType; }
        }
    }
}
