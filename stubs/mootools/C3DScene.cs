// Stand-in for the native 3D scene engine's scene class (mootools C3DScene): only reached through pointers handed to
// the engine functions of Module1; this engine holds no scene.
namespace mootools
{
    public struct C3DScene
    {
    }
}
