/*
 * Multisample keys under 3DFX names, with values distinct from the ARB and EXT enums.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_3DFX_multisample : int
    {

	    SampleBuffers3dfx= 0x2060,
	    Samples3dfx= 0x2061

    };
}
