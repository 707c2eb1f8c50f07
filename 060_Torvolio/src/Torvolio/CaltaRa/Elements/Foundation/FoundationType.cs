namespace Torvolio.CaltaRa.Elements.Foundation
{
    /// <summary>
    /// Values are declared in order, so Foundation is the default value 0.
    /// </summary>
    public enum FoundationType
    {
        Foundation,
        BasePlate,
        BucketFoundation,
        // The first commit's callers name these; each has its own value.
        BaseSlab, SingleFoundation, Slab, StripFoundation,
    }
}
