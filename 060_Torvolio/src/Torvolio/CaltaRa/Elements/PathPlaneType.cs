namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Plane a path lies in: flat, following the terrain, or following the terrain with a planar
    /// top.
    /// </summary>
    public enum PathPlaneType
    {
        Horizontal,
        FollowTerrain,
        FollowTerrainTopPlanar,
        // The callers name these; each has its own value.
        HORIZONTAL, Inclined, Location, PathPlaneType3D, Plane, TERRAIN, Terrain, WallAxis,
        // 050 Terrain.cs registers the fence properties under PLANE and FenceToolPolygon.cs finds them with
        // subtype 1.
        PLANE = FollowTerrain,
    }
}
