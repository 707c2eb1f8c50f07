
/*
 * Roof material slots, one per roof part or cladding kind, numbered 0 to 15 in declaration order;
 * reordering them changes every later value.
 */
namespace Torvolio.CaltaRa.Elements.Roof
{
    public enum RoofMaterial
    {
        CentrePurlin,
        Cladding,
        InternalCladding,
        RainGutter,
        InfPurlin,
        PrincipalCornice,
        ValleyBoard,
        Rafter,
        RidgePurlin,
        RidgeTile,
        Boarding,
        VergeTile,
        WallDiffSolid,
        CladdingSheetTrapezoidal,
        CladdingSheetCorrugated,
        CladdingSheetStandingSeam,
    }
}
