/*
 * One pixel type value, 0x21A0, shared with the ATI enum's only member.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_ARB_pixel_format_float : int
{
    TypeRgbaFloatArb = 0x21A0
}
}
