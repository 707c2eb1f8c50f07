using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Inside is the default value 0; LastInRow ends a row and LastInPath ends the whole path.
    /// </summary>
    public enum SegmentPosition
    {
        Inside,
        LastInRow,
        LastInPath,
        // The callers name these; each has its own value.
        EndSegment, FirstSegment, LastSegment, Normal, Regular,
    }
}
