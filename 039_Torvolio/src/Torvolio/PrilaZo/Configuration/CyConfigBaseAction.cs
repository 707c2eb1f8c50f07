namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// What happened to a configuration element, as told by <see cref="CyConfigBaseEventArgs"/>.
    /// </summary>
    public enum CyConfigBaseAction
    {
        /// <summary>Nothing happened.</summary>
        None = 0,
        /// <summary>A value of the element changed.</summary>
        Changed,
        /// <summary>The element was added to a collection.</summary>
        Added,
        /// <summary>The element was removed from a collection.</summary>
        Removed
    }
}
