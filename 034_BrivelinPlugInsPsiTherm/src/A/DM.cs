namespace A
{
    /// <summary>
    /// The optional calculation modules whose licence the main control checks: V needs
    /// sub-licence level 4, H level 5.
    /// </summary>
    internal enum DM
    {
        V,
        H
    }
}
