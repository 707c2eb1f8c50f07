namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// None is the default value 0, meaning no tree change.
    /// </summary>
    public enum TreeMutationReason
    {
        None,
        Inserted,
        Removed,
        Changed,
        ExChanged,
        Transformed
    }
}
