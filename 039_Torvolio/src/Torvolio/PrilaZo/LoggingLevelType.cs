namespace Torvolio.PrilaZo
{
    /// <summary>
    /// How much the program logs (<see cref="GlobalConfig.LoggingLevel"/>, set by the
    /// application setting "LoggingLevel" as its number).
    /// </summary>
    public enum LoggingLevelType
    {
        /// <summary>Exceptions do not log themselves.</summary>
        DoNotLog = 0,
        /// <summary>The level of a released program.</summary>
        Release = 1,
        /// <summary>Adds output for developers.</summary>
        Debug = 2,
        /// <summary>Adds the stack trace to every entry but plain notes.</summary>
        Verbose = 3,
        /// <summary>Logs everything.</summary>
        All = 4
    }
}
