/*
 * Bit flags for texture mapping options; only CylinderTopBottomPlanar is defined, at bit 0, and
 * None clears every bit.
 */
using System;



namespace Torvolio.CyVisu.Public
{
    [FlagsAttribute]
    public enum TextureFlags : int
    {
        // *******************************************************************
        // None

        None = 0x00000000,

        // *******************************************************************
        // CylinderTopBottomPlanar

        CylinderTopBottomPlanar = 0x00000001,
    };
}
