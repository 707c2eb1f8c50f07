/*
 * Kinds of casement movement, numbered from Fixed = 0 in declaration order up to Pendulum = 20, so
 * inserting a member shifts every value after it.
 */
namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
    public enum CasementType
    {
        Fixed,
        Turn,
        Hopper,
        Awning,
        TurnTilt,
        LiftTurn,
        HoriPivot,
        VertPivot,
        Slide,
        LiftSlide,
        Fold,
        LiftSlideTilt,
        Swing,
        SlideTilt,
        Tilt,
        TiltTurn,
        Tilted,
        Roll,
        SlideStacked,
        SlideLift,
        Pendulum
    }
}
