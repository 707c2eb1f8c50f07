/*
 * Lists the four shapes a preview can show: sphere, cylinder, box and torus.
 */
namespace Torvolio.CyVisu.Public
{
    public enum PreviewObjectType
    {
        Sphere,
        Cylinder,
        Box,
        Torus
    }
}
