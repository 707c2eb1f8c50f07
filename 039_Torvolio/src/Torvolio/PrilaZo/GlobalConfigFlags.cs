using System;

namespace Torvolio.PrilaZo
{
    /// <summary>
    /// Switches of the program, set as a decimal bit mask by the application setting "AppFlags".
    /// </summary>
    [Flags]
    public enum GlobalConfigFlags
    {
        None = 0,
        /// <summary>Solids are backed up (<see cref="GlobalConfig.BackupSolids"/>).</summary>
        BackupSolids = 1,
        /// <summary>Undo and redo are off (<see cref="GlobalConfig.DisableUndoRedo"/>).</summary>
        DisableUndoRedo = 2
    }
}
