namespace Torvolio.PrilaZo.Configuration
{
    /// <summary>
    /// The exact class of a configuration element (<see cref="CyConfigBase.GetElementType"/>).
    /// </summary>
    public enum CyConfigBaseType
    {
        /// <summary>None of the classes below.</summary>
        Null = 0,
        CyConfigBase,
        CyConfigOption,
        CyConfigCategory,
        CyConfig
    }
}
