namespace Torvolio.PrilaZo.IO {
    /// <summary>
    /// Where a search path comes from.
    /// </summary>
    public enum PathLocation {
        Catalog,
        LocalUserPath,
        UserDefinedPath,
        HiddenPath,
        /// <summary>An entry that only labels a place, not a path.</summary>
        Location,
        InvalidPath,
    }
}
