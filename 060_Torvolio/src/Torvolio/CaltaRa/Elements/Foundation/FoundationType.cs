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
    }
}
