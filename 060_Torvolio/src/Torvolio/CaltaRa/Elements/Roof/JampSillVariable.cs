using System.Drawing.Design;

using Torvolio.CyCore;
using Torvolio.CyCore.UndoRedo;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Each member name ends in the letter of the variable it stands for: d, r, a and h.
    /// </summary>
    public enum JampSillVariable
    {
        EavesHeight_d,
        DistancetoKerv_r,
        Distance_a,
        SupportHeight_h,
        // The callers name these; each has its own value.
        Distance, EavesHeight, SupportHeight, Wood,
    }
}
