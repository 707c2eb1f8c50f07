using System;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    /// <summary>
    /// Bit flags; the profile flags and the mounted-on-axes flags can be combined.
    /// </summary>
    [Flags]
    public enum SolarMountingFlags
    {
        None = 0,

        /// <summary>
        /// Module sind über profile sind montiert
        /// </summary>
        ProfileHorizontalTop = 1 << 0,

        /// <summary>
        /// Module sind über vertikale profile monitiert
        /// </summary>
        ProfileVerticalTop = 1 << 1,
        /// <summary>
        /// Mounted on vertical axes.
        /// </summary>
        MountedOnVerticalAxes = 1 << 2,
        MountedOnHorizontalAxes = 1 << 3,

        /// <summary>
        /// Module Montage-Element
        /// </summary>
        MountedCustom = 1 << 4,
        /// <summary>
        /// Profiles are aligned at the top.
        /// </summary>
        ProfileTopAligned = 1 << 5,

        /// <summary>
        /// Runde Module aufs Eckiege Profilabwickeln
        /// </summary>
        WithProfiles = 1 << 6
    }
}
