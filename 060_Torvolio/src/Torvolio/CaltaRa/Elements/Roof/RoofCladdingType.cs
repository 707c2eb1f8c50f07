/*
 * Roof cladding kinds with implicit values 0 to 17 in declaration order. Names that differ only in
 * case or spelling, such as None and NONE, still keep distinct values.
 */
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Elements.Roof
{
    public enum RoofCladdingType
    {
        Tile,
        CrownTile,
        Slat,
        StandingSeam,
        CorrugatedSheet,
        Trapeze,
        RCT_Trapezprofile,
        RCT_ProfiledSteelSheet,
        RCT_StandingSeam,
        CORRUGATEDSHEET,
        NONE,
        STANDINGSEAM,
        Trapezprofil,
        None,
        Trapez,
        Corrugated,
        Trapezbinder,
        Wellblech
    }
}
