/*
 * Holds the single key DepthFloatExt as an int for WGL calls.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_EXT_depth_float : int
{
	DepthFloatExt= 0x2040
}
}
