/*
 * Pbuffer keys under Ext names, sharing values with the ARB enum, plus the two Optimal size keys.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_EXT_pbuffer : int
{
	DrawToPbufferExt= 0x202D,
	PbufferLargestExt= 0x2033,
	OptimalPbufferWidthExt= 0x2031,
	MaxPbufferPixelsExt= 0x202E,
	MaxPbufferHeightExt= 0x2030,
	OptimalPbufferHeightExt= 0x2032,
	PbufferWidthExt= 0x2034,
	MaxPbufferWidthExt= 0x202F,
	PbufferHeightExt= 0x2035
}
}
