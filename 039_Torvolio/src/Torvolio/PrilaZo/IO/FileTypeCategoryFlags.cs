/*
 * Combinable bit flags for file type categories, with None as zero.
 */
using System;

namespace Torvolio.PrilaZo.IO {

    [Flags]
    public enum FileTypeCategoryFlags {
        None = 0,
        AllowUseObjectSize = 1,
        ShowOnTheFly = 2,
    }
}
