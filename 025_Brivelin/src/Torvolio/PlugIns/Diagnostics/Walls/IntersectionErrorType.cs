namespace Torvolio.PlugIns.Diagnostics.Walls
{
    /// <summary>
    /// Tipología del error detectado en la intersección de dos muros.
    /// </summary>
    internal enum IntersectionErrorType
    {
        /// <summary>
        /// Zero is the enum default, so an unset value means no error.
        /// </summary>
        None        = 0,
        Outside     = 1,
        Overlapping = 2,
        Extending   = 3
    }
}
