using System;

namespace Torvolio.CyCore.PlugIn
{
    #region BaseObjectMenuItemFlags Enum
    /// <summary>
    /// Flags to further specify a menu entry.
    /// </summary>
    /// 
    [Flags]
    public enum MenuEntryFlags
    {
        /// <summary>
        /// No special flag
        /// </summary>
        /// 
        None = 0,
        /// <summary>
        /// If the entry should have a checkbox it has to be defined by this flag.
        /// </summary>
        Checkable = 1,
    }
    #endregion

}
