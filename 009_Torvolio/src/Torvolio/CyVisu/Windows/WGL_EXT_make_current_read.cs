/*
 * Only the invalid pixel type error, with the same value as the ARB enum's.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_EXT_make_current_read : int
{
	ErrorInvalidPixelTypeExt= 0x2043
}
}
