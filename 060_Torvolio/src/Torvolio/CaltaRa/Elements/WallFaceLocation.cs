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
        // The callers name these; each has its own value.
        Inner, Outer, Outside, Inside, InsideLastSegment,
    }
}
