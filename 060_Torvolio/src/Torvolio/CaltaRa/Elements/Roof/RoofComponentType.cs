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
        Eaves = 10, HallPurlin, MiddlePurlin, RidgeBeam = 14, RidgeValleyRafter, eCollarBeam, eCut, ePurlin,
        // The roof's wood construction and wood dimensions pages (029) switch and size the collar beams and the common
        // purlins under these names; the timber structure builds the collars under CollarBeam (at the collar height the
        // same page sets) and the purlin it calls "Common purlin" under CentrePurlin, so the names are the same parts.
        Collar = CollarBeam, CollarBlocks = CollarBeam, CommonPurlin = CentrePurlin, Purlin = CentrePurlin,
    }
}
