namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Enums
{
    /// <summary>
    /// The direction a mounting profile runs in on the raster (stored as the profile option's value).
    /// </summary>
    public enum MountingDirection
    {
        Horizontal = 0,
        Vertical = 1
    }
}
