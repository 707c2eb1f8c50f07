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
        FollowTerrainTopPlanar
    }
}
