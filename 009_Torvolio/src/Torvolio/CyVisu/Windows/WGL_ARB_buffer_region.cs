/*
 * Four buffer bits, the powers of two from 1 to 8, that can be ORed into one mask.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_ARB_buffer_region : int
{
	BackColorBufferBitArb= 0x00000002,
	StencilBufferBitArb= 0x00000008,
	FrontColorBufferBitArb= 0x00000001,
	DepthBufferBitArb= 0x00000004
}
}
