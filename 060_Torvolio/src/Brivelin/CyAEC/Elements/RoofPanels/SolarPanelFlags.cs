using System;

namespace Brivelin.CyAEC.Elements.RoofPanels
{
    /// <summary>
    /// Flags can be combined, so an external offset and a transparent view give 3.
    /// </summary>
    [Flags]
    public enum SolarPanelFlags
    {
        None = 0,
        /// <summary>
        /// offset along panel-symmetry axis (y for vertical panels)
        /// </summary>
        IsExternalOffset = 1 << 0,

        TransparentVisu = 1 << 1
    }
}
