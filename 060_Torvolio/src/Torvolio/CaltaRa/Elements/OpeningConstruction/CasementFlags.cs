/*
 * Combinable casement flags valued 1, 2, 4 and 8; no member is named for 0.
 */
using System;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    [Flags]
    public enum CasementFlags
    {
        CreateFrame = 1 << 0,
        OpensFirst = 1 << 1,
        OpensOutside = 1 << 2,
        Door = 1 << 3
    }
}
