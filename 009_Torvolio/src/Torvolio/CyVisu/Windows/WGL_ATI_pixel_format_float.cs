/*
 * Same single value as the ARB float enum, under the ATI name.
 */
namespace Torvolio.CyVisu.Windows
{
    public enum WGL_ATI_pixel_format_float : int
{
    TypeRgbaFloatAti = 0x21A0
}
}
