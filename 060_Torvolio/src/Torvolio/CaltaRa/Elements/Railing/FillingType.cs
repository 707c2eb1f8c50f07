using System;

namespace Torvolio.CaltaRa.Elements.Railing
{
    /// <summary>
    /// None is the last member, so the default value 0 is Horizontal and not None.
    /// </summary>
    public enum FillingType
    {
        Horizontal,
        Vertical,
        Grid,
        Solid,
        Object,
        None,
        // The callers name these; each has its own value (after None).
        Tube, Bar, FrameFill, Panel, VerticalBars, HorizontalBars, Matrix,
    }
}
