// Stand-in for the native 3D scene engine's material map class (mootools CMaterialMap): a material's texture map
// with its mapping channel, only reached through pointers that Module1 hands out; a scene-less engine hands out none.
namespace mootools
{
    public struct CMaterialMap
    {
    }
}
