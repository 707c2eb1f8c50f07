/*
 * Update bit flags; zero has no name and means no flag is set.
 */
using System;
namespace Torvolio.PrilaZo.Update {

    [Flags]
    public enum UpdateFlags {
        ShowDownloadedUpdatesOnStartup = 1,
    }
}
