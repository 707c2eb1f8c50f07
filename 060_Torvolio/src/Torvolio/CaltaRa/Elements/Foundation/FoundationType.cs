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
        // The callers name these; each has its own value.
        BaseSlab = 3, Slab = 5, StripFoundation,
        // 014 ConstructionalParts.Initialize.cs registers the foundation properties under SingleFoundation; the foundation
        // tools find them with subtype 0.
        SingleFoundation = Foundation,
    }
}
