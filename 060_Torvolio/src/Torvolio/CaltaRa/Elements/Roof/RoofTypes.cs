namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Where collar beams are placed; BothSides is the default value 0.
    /// </summary>
    public enum eCollarBeamPos
    {
        BothSides,
        Central,
        Left,
        Right,
        // The callers name these; each has its own value.
        eBeamLeft, eBeamRight, eDoubleSided, eLeft, eMiddle, eRight, eTwoBeamSides,
    }

    /// <summary>
    /// Values are fixed on purpose, so keep them the same if you reorder members.
    /// </summary>
    public enum eCreaseTyp
    {
        Linear = 0,
        WingArc = 1,
        WingEyebrow = 2,
        WingTrapezoidal = 3,
        WingTriangle = 4,
        Shed = 5,  // always planar (e.g. dormer shed) rafters from intersecting gable roof gets cut
        // The callers name these; each has its own value.
        Cheek, GratterSupport, Insulation, Top, eBarge, eVerg,
    }
    /// <summary>
    /// Explicit values 0 to 6; Shed is the default value.
    /// </summary>
    public enum eDormerTypes
    {
        Shed = 0,
        Gable = 1,
        Triangle = 2,
        Hip = 3,
        Trapezoidal = 4,
        Arc = 5,
        Eyebrow = 6,
        // named by the ACP loader
        Arched = 7,
        Arched3 = 8,
        Gabled = 9,
        Hipped = 10,
        Simple = 11,
        Trapez = 12,
        // The callers name these; each has its own value.
        A, B, Vogen, Wall, Z,
    }
    /// <summary>
    /// nothing is 0, so the default value is no principal cornice.
    /// </summary>
    public enum ePrincipalCorniceType
    {
        nothing = 0,
        Typ1 = 1,
        Typ2 = 2,
        Typ3 = 3,
        // The callers name these; each has its own value.
        Cornice, Cornice2, Cornice3, Head, None, brickwork, double_brickwork, double_brickwork_inverted,
    }
    /// <summary>
    /// eMiddle is the default value 0.
    /// </summary>
    public enum ePurlinAlignment
    {
        eMiddle = 0,
        eFixPlumbDistance = 1,
        // The callers name these; each has its own value.
        Axis, eCentred,
    }
    public enum ePurlinBurrType
    {
        eNothing = 0,
        eTopSide = 1,
        eDoubleSide = 2,
        // The callers name these; each has its own value.
        InnerBurr, InnerChalk, LeftBurr, RightBurr, eAbove, eBelow, eNone,
    }
    public enum ePurlinLocationType
    {
        eVertical = 0,
        eRotatedLocal = 1,
        eRotatedGlobal = 2,
        // The callers name these; each has its own value.
        CrossToSurface, VerticalToGround, eAbove, eAbsolut, eDefault, eInferior, eNormal, eOverPitch, eOverPurlin, pltLongitudinal, plt_Suppressed,
    }
    /// <summary>
    /// eNothing is 0, so the default value is no rafter cut.
    /// </summary>
    public enum eRafterCutType
    {
        eNothing = 0,
        eRightAngled = 1,
        eVertical = 2,
        eHorizontal = 3,
        eAngleGlobal = 4,
        eAngleLocal = 5,
        // The callers name these; each has its own value.
        ByAngle, Cutted, First3, HeadSoffitCut, Layer1Dach2First, NoCut, RebateNotch, ToCenter, TransverseToAxes, Vertical, double_parallel_to_plumb, eCutNone, eCutParallelAxis, eCutParallelRafter, eCutPerpAxis, eCutPerpPitch, ect_Angle, ect_AngleOfProjectedUpperEdge, ect_Horizontal, ect_None, ect_RightAngle, ect_Verticel, none,
    }
    public enum eRafterRidgeType
    {
        eVertial = 0,
        eLapJoint = 1,
        // The callers name these; each has its own value.
        Dach1OnFirst2, Dach1OnPitch, RRT_Cut, RRT_Flying, RafterPlusHeight, Tan, aligned, eOnePlumb, eRidgeBeamAboveMiddle, eRidgeBeamFlush, flat_vertical, rrt_Normal,
    }
    /// <summary>
    /// Axis kinds used by GetFasteningLines and by the solar mounting type.
    /// </summary>
    public enum eRoofCreaseAxisType
    {
        rafter = 0,
        battens = 1,
        couplingPurlin = 2,
        trapezProfile = 3,
        couplingPurlinDivideAxis = 4,
        NONE = 5,
        BOTH = 6,
        // The callers name these; each has its own value.
        Rafter, eHorizontal, eLathing, eRafterEdgeLower, eRafterEdgeUpper, eWall,
    }
    public enum eSupportingPoint
    {
        OnCeiling = 0,
        OnRafters = 1,
        // The callers name these; each has its own value.
        InnerCorner, OuterCorner,
    }

    /// <summary>
    /// The values do not follow the depth order of the layers; Nothing is 5, so the default value 0
    /// is AboveConstructionLayer.
    /// </summary>
    public enum eRoofSolidTyp
    {
        AboveConstructionLayer = 0,
        BelowTopSideOfIntenalCladdingLayer = 1,
        AboveRoofStructureBottom = 2,
        AboveInternalCladding = 3,
        AboveRaftersCladding = 4,
        Nothing = 5,
        AboveRafters = 6,
        AboveCladding = 7,
        // The callers name these; each has its own value.
        ConstructionLayerSolid,
    }

    /// <summary>
    /// Chooses whether roof solids include dormers, only dormers, or only roof surfaces.
    /// </summary>
    public enum eRoofSolidDormerType
    {
        withDormers = 0,
        onlyDormers = 1,
        onlyRoofSurfaces = 2,
        // The callers name these; each has its own value.
        eRoofSolidOnlyDormer, eRoofSolidWithoutDormer,
    }


}
