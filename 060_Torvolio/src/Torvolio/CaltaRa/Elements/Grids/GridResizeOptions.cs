namespace Torvolio.CaltaRa.Elements.Grids
{
    /// <summary>
    /// Choices for how grid cells are resized; the spelling of ResizeBefor is part of the name and
    /// must be kept.
    /// </summary>
    public enum GridResizeOptions
    {
        ResizeBefor,
        ResizeAfter,
        FitAll,
        ResizeAll,
        ResizeNothing,
        // named by the grid elements, its own
        Width,
        // The callers name these; each has its own value.
        All,
    }
}
