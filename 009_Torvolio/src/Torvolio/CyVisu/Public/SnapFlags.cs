using System;
using System.Runtime.InteropServices;



namespace Torvolio.CyVisu.Public
{
    /// <summary>
    /// Each flag is a distinct power of two, so flags combine with OR. For example, SnapOnPoints |
    /// SnapOnFaces = 5 and SnapOnAll = 15. SnapOnAll lists its members explicitly, so a new flag is
    /// not included until it is added there. HasFlag(SnapOnNothing) is always true.
    /// </summary>
    [ComVisibleAttribute(true), FlagsAttribute]
    public enum SnapFlags : int
    {
        // *******************************************************************
        // SnapOnNothing

        SnapOnNothing=0,

        // *******************************************************************
        // SnapOnPoints

        SnapOnPoints=1,

        // *******************************************************************
        // SnapOnEdges

        SnapOnEdges=2,

        // *******************************************************************
        // SnapOnFaces

        SnapOnFaces=4,

        // *******************************************************************
        // SnapOnLines

        SnapOnLines=8,

        // *******************************************************************
        // SnapOnAll

        SnapOnAll = (SnapOnPoints | SnapOnEdges | SnapOnFaces | SnapOnLines),

        // *******************************************************************
        // Named by the previews, catalog dialogs, 3D view and solid tool; each has a bit of its own

        SnapToLine = 0x10,
        SnapToPoint = 0x20,
        SnapToFace = 0x40,
        All = 0x80,
        SnapAll = 0x100,
        Vertex = 0x200,
        SnapPoints = 0x400,
        SnapPointsChecked = 0x800,
        SnapEdge = 0x1000,
        SnapEdgeChecked = 0x2000,
        Geometry = 0x4000,
        PointInPlane = 0x8000,
        PointOnLine = 0x10000,
        None = 0x20000,

        // *******************************************************************
        // Named by the terrain elements page (050) and converter progress dialog (053); each has a bit of its own

        Subpoints = 0x40000,
        Edge = 0x80000,
        Face = 0x100000,
        Background = 0x200000,
        Grid = 0x400000,
        ObjectSnaps = 0x800000,
        GridSnaps = 0x1000000,
        ObjectBoundingBoxSnaps = 0x2000000,
    };
}
