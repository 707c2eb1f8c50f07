using System.ComponentModel;

using Torvolio.CyCore;
using Torvolio.CaltaRa.Model;


namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Values are shown through a localized enum converter, so member names work as lookup keys for
    /// display text.
    /// </summary>
    [TypeConverter(typeof(LocalizedEnumConverter))]
    public enum WallFaceLocation
    {
        Right,
        Rear,
        Left,
        Front,
        Top,
        Bottom,
        // The first commit's callers name these; each has its own value.
        Inner, Outer,
        // the same as the long sides: 072's wall and strip foundation quantities label Outside "Right side" and
        // Inside / InsideLastSegment "Left side", and count only these as side areas (not the end faces)
        Outside = Right, Inside = Left, InsideLastSegment = Left,
    }
}
