namespace Torvolio.CaltaRa.Elements.Openings
{
    /// <summary>
    /// Values are declared in order, so Default is the default value 0.
    /// </summary>
    public enum PredefinedRepresentationType
    {
        Default,
        SlidingDoor,
        FoldingDoor,
        // The callers name these; each has its own value.
        None,
    }
}
