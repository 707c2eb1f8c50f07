/*
 * Two combinable flags, Door = 1 and UseParapet = 2; no member is named for 0.
 */
using System;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    [Flags]
    public enum ConstructionFlags
    {
        Door = 1 << 0,
        UseParapet = 1 << 1
    }
}
