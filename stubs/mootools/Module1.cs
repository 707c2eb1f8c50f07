// Stand-in for the native 3D scene engine's functions (mootools) as the C++/CLI loader reaches them (Module1, the
// module's global functions). The engine is not rebuilt: it reads no file into a scene, so it holds no scene, and
// every lookup in a scene answers none.
using mootools;

public static unsafe class Module1
{
    /// <summary>
    /// No mapping channel: the channel id the engine answers for a map it does not hold.
    /// </summary>
    private const uint NoChannel = uint.MaxValue;

    /// <summary>
    /// Reads a 3D library file into a new scene; null when the engine cannot read the file. This engine reads none.
    /// </summary>
    public static C3DScene* ReadScene(char* fileName)
    {
        return null;
    }

    /// <summary>
    /// The material with the given id in the scene, or null. A scene-less engine holds no material.
    /// </summary>
    public static C3DMaterial* mb(C3DScene* scene, uint id)
    {
        return null;
    }

    /// <summary>
    /// The material's texture map, or null. A scene-less engine holds no map.
    /// </summary>
    public static CMaterialMap* ma(C3DMaterial* material)
    {
        return null;
    }

    /// <summary>
    /// The mapping channel of the map (with the engine's default channel when the map names none); none for a map
    /// the engine does not hold.
    /// </summary>
    public static uint lz(CMaterialMap* map, bool useDefault)
    {
        return NoChannel;
    }
}
