namespace Torvolio.PrilaZo
{
    /// <summary>
    /// The kind of a log entry written through <see cref="Logging"/>.
    /// </summary>
    public enum LoggingType
    {
        /// <summary>No kind given.</summary>
        Unspecified = 0,
        /// <summary>A plain note; never gets a stack trace.</summary>
        Information,
        /// <summary>A state that may lead to a fault.</summary>
        Warning,
        /// <summary>A fault the program goes on from.</summary>
        Error,
        /// <summary>A fault the program cannot go on from.</summary>
        Fatal,
        /// <summary>Output for developers.</summary>
        Debug,
        /// <summary>An exception caught and handled.</summary>
        ExceptionCaught,
        /// <summary>An exception created to be thrown.</summary>
        ExceptionThrown,
        /// <summary>An exception logged as it is (the opening construction plug-in's logs).</summary>
        Exception,
        // named by the ACP loader
        Bad,
        // the kinds the program's parts name, each a kind of its own
        both,
        CYLT_CRITICAL,
        DEBUG,
        Debugging,
        eError,
        eERROR,
        eFatal,
        ERR,
        ERROR,
        ErrorDebug,
        ErrorMessage,
        EssentialException,
        eTrace,
        Exclamation,
        FATAL,
        Fehler,
        Info,
        LogError,
        LOGEXCEPTION,
        LogFile,
        logOnlyFile,
        ltError,
        MessageOnly,
        Report,
        Status,
        System,
        WARNING,
        WarningMessage,
    }
}
