using System;

namespace Brivelin.CyAEC.Elements.RoofPanels
{
    /// <summary>
    /// Bits can be combined; for example WithProfiles together with ProfileTopAligned gives 96.
    /// </summary>
    [Flags]
    public enum SolarMountingFlags
    {
        None = 0,
        /// <summary>
        /// +|+_|_+|_______________+|+
        /// </summary>
        ProfileHorizontalTop = 1 << 0,
        /// <summary>
        /// |__|||||||||||||||||__|
        /// </summary>
        ProfileVerticalTop = 1 << 1,
        /// <summary>
        /// profiles on horizontal axes
        /// </summary>
        MountedOnVerticalAxes = 1 << 2,
        /// <summary>
        /// profiles on vertical axes
        /// </summary>
        MountedOnHorizontalAxes = 1 << 3,
        /// <summary>
        /// custom mounting
        /// </summary>
        MountedCustom = 1 << 4,
        /// <summary>
        /// +-|+-|+
        /// </summary>
        ProfileTopAligned = 1 << 5,
        /// <summary>
        /// with profiles
        /// </summary>
        WithProfiles = 1 << 6
    }
}
