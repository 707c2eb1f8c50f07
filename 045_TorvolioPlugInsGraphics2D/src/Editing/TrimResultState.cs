using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Definitions.Geos;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.IntersectionPointData;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Tools.Snaps;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using IntersectionTest = Torvolio.CyMath.Geo3D.IntersectionTest;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
    /// <summary>
    /// Outcomes of a trim attempt on one element.
    /// </summary>
    enum TrimResultState
    {
        NoIntersection,
        NothingToDo,
        Extension,
        Clipping,
        /// <summary>
        /// Both clipping and extension apply.
        /// </summary>
        ClipAndExtend
    }
}
