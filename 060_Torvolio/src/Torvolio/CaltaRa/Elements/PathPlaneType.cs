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
        // The first commit's callers name these; each has its own value.
        HORIZONTAL, Inclined, Location, PLANE, PathPlaneType3D, Plane, TERRAIN, Terrain, WallAxis,
    }
}
