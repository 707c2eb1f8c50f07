/*
 * Describes a file type category by its identifiers and CyFileType with custom type ID, plus its
 * localized name, default paths, flags and IORegister.
 */
using System;

namespace Torvolio.PrilaZo.IO {

    public interface IFileTypeCategory {
        object CategoryID { get; }
        int CustomCategoryID { get; set; }
        CyFileType FileType { get; }
        int CustomFileTypeID { get; }
        string LocalizedCategoryName { get; }
        PathList DefaultPaths { get; }
        FileTypeCategoryFlags Flags { get; set; }
        IORegister IORegister { get; }
    }
}
