/*
 * WGL context-creation values as ints: DebugBit and ForwardCompatibleBit are bits to OR, the
 * others single keys.
 */
using System;

using OpenTK;
using OpenTK.Graphics;
using OpenTK.Platform;



namespace Torvolio.CyVisu.Windows
{
    public enum ArbCreateContext : int 
    {
	    DebugBit= 0x0001,
	    ForwardCompatibleBit= 0x0002, 
	    MajorVersion= 0x2091,
	    MinorVersion= 0x2092,
        LayerPlane= 0x2093,
        Flags= 0x2094,
        ErrorInvalidVersion= 0x2095
    };
}
