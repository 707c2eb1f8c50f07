/*
 * Wall positions Front = 0, Left = 1, Right = 2, in a different order from WallFaceLocation.
 */
namespace Torvolio.CaltaRa.Elements
{
    public enum WallLocation
    {
        Front,
        Left,
        Right
    }
}
