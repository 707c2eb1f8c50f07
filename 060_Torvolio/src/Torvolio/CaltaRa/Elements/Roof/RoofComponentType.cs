using Torvolio.CyCore;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Rafter is 0 and CollarBeam is 1, and then the values jump to 3. Value 2 is not used, so keep
    /// the explicit numbers if you reorder members.
    /// </summary>
    public enum RoofComponentType
    {
        Rafter,
        CollarBeam,
        CentrePurlin = 3,
        RidgePurlin = 4,
        HipValleyRafter = 5,
        CollarBoard = 6,
        // The first commit's callers name these; each has its own value.
        Collar, CollarBlocks, CommonPurlin, Eaves, HallPurlin, MiddlePurlin, Purlin, RidgeBeam, RidgeValleyRafter, eCollarBeam, eCut, ePurlin,
    }
}
