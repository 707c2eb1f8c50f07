/*
 * Lists five outcome states, from no intersection through extension, clipping, or both combined,
 * without any behavior.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.Graphics2D.Editing
{
    enum TrimResultState
    {
        NoIntersection,
        NothingToDo,
        Extension,
        Clipping,
        ClipAndExtend
    }
}
