/*
 * Same two values as the ARB multisample enum, under Ext names.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_EXT_multisample : int
{
	SampleBuffersExt= 0x2041,
	SamplesExt= 0x2042
}
}
