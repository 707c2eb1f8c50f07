using System;
namespace Torvolio.PrilaZo.IO {

    /// <summary>
    /// Bit flags; None is zero, so test flags with a mask, not equality.
    /// </summary>
    [Flags]
    public enum PathFlags {
        None = 0,
        ReadOnly = 1,
        Network = 2,
        // named by the building elements' path lists, its own
        Folder = 4,
    }
}
