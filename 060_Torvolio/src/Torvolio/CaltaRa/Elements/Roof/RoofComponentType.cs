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
        // The callers name these; each has its own value.
        Eaves = 10, HallPurlin, MiddlePurlin, RidgeBeam = 14, RidgeValleyRafter, eCut = 17, ePurlin,
        // The same parts: the wood construction page (029 WoodConstructionPage.Brivelin.cs:102-110) shows the common
        // purlin's height from CentrePurlinHeightBE and the collar blocks' from CollarBeamHeightBE and CollarBeamOpt; the
        // wood dimensions page (029 WoodDimensionsPage.cs:224-231) fills the collar beam's fields from Collar and the
        // common purlin's from Purlin; 060 ad/B.cs:1171 lists the centre purlin as "strCommonPurlin".
        // The roof shape (036 BaseRoofShapeEx.cs CopySectionPropertiesToTheRoofShapeStructure) gives its collar beams the
        // use and the size that these pages write under CollarBlocks and Collar from eCollarBeam.
        Collar = CollarBeam, CollarBlocks = CollarBeam, CommonPurlin = CentrePurlin, Purlin = CentrePurlin,
        eCollarBeam = CollarBeam,
    }
}
