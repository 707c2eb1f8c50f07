/*
 * Pbuffer attribute keys as ints, listed out of numeric order; WGL_EXT_pbuffer repeats these
 * values under Ext names and adds 0x2031 and 0x2032.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_ARB_pbuffer : int
{
	PbufferWidthArb= 0x2034,
	TransparentGreenValueArb= 0x2038,
	PbufferHeightArb= 0x2035,
	PbufferLostArb= 0x2036,
	DrawToPbufferArb= 0x202D,
	TransparentIndexValueArb= 0x203B,
	TransparentRedValueArb= 0x2037,
	MaxPbufferPixelsArb= 0x202E,
	TransparentAlphaValueArb= 0x203A,
	MaxPbufferWidthArb= 0x202F,
	MaxPbufferHeightArb= 0x2030,
	TransparentBlueValueArb= 0x2039,
	PbufferLargestArb= 0x2033
}
}
