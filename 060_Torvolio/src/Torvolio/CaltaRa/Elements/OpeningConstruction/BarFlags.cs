/*
 * Combinable flags that fix a bar's start and end X and Y; for example, FixStartPosX | FixEndPosX
 * = 5.
 */
using System;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    [Flags]
    public enum BarFlags
    {
        None = 0,
        FixStartPosX = 1 << 0,
        FixStartPosY = 1 << 1,
        FixEndPosX = 1 << 2,
        FixEndPosY = 1 << 3
    }
}
