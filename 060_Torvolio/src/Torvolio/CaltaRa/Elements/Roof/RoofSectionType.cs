namespace Torvolio.CaltaRa.Elements.Roof
{
    /// <summary>
    /// Roof section shapes, with dormer wing shapes at the end.
    /// </summary>
    public enum RoofSectionType
    {
        Hipped,
        Mansard,
        MansardEx,
        GableEnd,
        HippedGableEnd,
        HippedGableEndWithHole,
        DormerTriangleWing,
        DormerTrapezWing,
        DormerArcWing,
        DormerEyebrowWing,
        // named by the ACP loader
        FlatSide,
        Gable,
        Plain,
        True,
        Unknown,
        VerticalSide,
        // The callers name these; each has its own value.
        AsymmetricalDoublePitch, Flat, GableShed, MonoPitch, MonoPitchReverse, Quad, Quad2, Roof, Straight, Symmetrical, Trapez, Triangle,
    }
}
