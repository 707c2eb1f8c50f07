/*
 * Panel flags: None = 0, and setting both flags gives 3.
 */
using System;

namespace Torvolio.CaltaRa.Elements.RoofPanels
{
    [Flags]
    public enum SolarPanelFlags
    {
        None = 0,
        IsExternalOffset = 1 << 0,
        TransparentVisu = 1 << 1
    }
}
