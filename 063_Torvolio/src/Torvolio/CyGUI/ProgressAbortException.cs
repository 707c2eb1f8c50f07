using System;
using System.Reflection;
using Torvolio.PrilaZo;

namespace Torvolio.CyGUI
{
    /// <summary>
    /// Use this exception to indicate an abnormal operation progress to be aborted.
    /// </summary>
    /// <seealso cref="Torvolio.CyUtil.BaseException"/>
    public class ProgressAbortException : BaseException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressAbortException"/> class.
        /// </summary>
        public ProgressAbortException() : this("Progress aborted.", null, Assembly.GetCallingAssembly(), true)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressAbortException"/> class.
        /// </summary>
        /// <param name="message">The message that describes the error.</param>
        public ProgressAbortException(string message) : this(message, null, Assembly.GetCallingAssembly(), true)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressAbortException"/> class.
        /// </summary>
        /// <param name="message">The message that describes the error.</param>
        /// <param name="inner">The exception that is the cause of the current exception, or null if no inner
        /// exception is specified.</param>
        public ProgressAbortException(string message, Exception inner) : this(message, inner, Assembly.GetCallingAssembly(), true)
        { }

        /// <summary>
        /// The public constructors all pass their caller's assembly and true, so every abort writes
        /// the message to the log once.
        /// </summary>
        internal ProgressAbortException(string message, Exception inner, Assembly callingAssembly, bool log) : base(message, inner)
        {
            // Initialize gets the assembly passed in, since GetCallingAssembly evaluated here
            // would only see this assembly.
            Initialize(callingAssembly);

            // Message is read after the base constructor has set it, so the default text is logged
            // when no message was given.
            if (log) Logging.Log(null, Message, LoggingType.MessageOnly);
        }
    }
}
