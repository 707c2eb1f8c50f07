// Stand-in for the native 3D scene engine's material class (mootools C3DMaterial): only reached through pointers that
// the engine functions of Module1 hand out; a scene-less engine hands out none.
namespace mootools
{
    public struct C3DMaterial
    {
    }
}
