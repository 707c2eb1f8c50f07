/*
 * Two error codes as ints; 0x2043 is also the EXT enum's only value.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_ARB_make_current_read : int
{
            
	ErrorInvalidPixelTypeArb= 0x2043,
	ErrorIncompatibleDeviceContextsArb= 0x2054
}
}
