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
    };
}
