using System;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    [Flags]
    public enum MountingGridFieldFlags
    {
        None = 0,

        /// <summary>
        /// Set by automatic layout for fields that get no module. The values are distinct bits, so
        /// they can be combined with the user flags.
        /// </summary>
        AutoNoElement = 1 << 0,

        /// <summary>
        /// These modules should be ordered, the user chooses for changing
        /// </summary>
        UserSetElement = 1 << 1,

        /// <summary>
        /// These modules shouldn't be ordered, no user action for changes
        /// </summary>
        UserNoElement = 1 << 2,
        // The callers name these; each has its own value.
        AllyByRule = 1 << 3, IsSolarPanel = 1 << 4,
    }
}
