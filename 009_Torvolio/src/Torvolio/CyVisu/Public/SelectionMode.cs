using System.Runtime.InteropServices;



namespace Torvolio.CyVisu.Public
{
    /// <summary>
    /// COM-visible, so the numeric values Frame = 0 and Material = 1 are seen by COM clients.
    /// </summary>
    [ComVisibleAttribute(true), ]
    public enum SelectionMode
    {
        // *******************************************************************
        // Frame

        Frame=0,

        // *******************************************************************
        // Material

        Material,

        // *******************************************************************
        // Wireframe: the selected object's edges are drawn over it

        Wireframe,

        // BoundingBox: the same as Wireframe: the selection overlay that draws the selected node's bounds box
        // tests BoundingBox in App/Rendering/SceneGraphRenderer.OverlaysAndNodes.cs:892 (RenderNodeWithOverlays) and Wireframe in
        // its other copy, SceneGraphRenderer.SurfacesAndOutlines.cs:69 (RenderNodeSurface).
        BoundingBox = Wireframe,
    };
}
