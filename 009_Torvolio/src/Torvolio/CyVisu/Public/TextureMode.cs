using System.Runtime.InteropServices;



namespace Torvolio.CyVisu.Public
{
    /// <summary>
    /// COM-visible, with Planar = 0 and the following members counting up. Reordering changes the
    /// values COM clients receive.
    /// </summary>
    [ComVisibleAttribute(true), ]
    public enum TextureMode
    {
        // *******************************************************************
        // Planar

        Planar = 0,

        // *******************************************************************
        // Cylinder

        Cylinder,

        // *******************************************************************
        // Sphere

        Sphere,

        // *******************************************************************
        // Normal (texture coordinates as the geometry gives them)

        Normal,

        // *******************************************************************
        // Planar, per face

        PerPlanarFace,

        // named by the start wizard and the facade grid, each its own
        Asymetric,
        Y,

        // named by the solids (cone, cylinder, sphere, torus, wedge), terrain and carousel; each its own
        Cylindric,
        Cylindrical,
        Radial,
        Standard,
        Trilinear,
        ExtrusionBottom
    };
}
