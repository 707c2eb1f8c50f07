namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Reflection;

    /// <summary>
    /// Signals any file base io exception.
    /// </summary>
    public class BaseIOException : BaseException
    {
        #region Constructors

        /// <summary>
        /// Initializes the instance of the BaseIOException class.
        /// </summary>
        public BaseIOException()
            : this(string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseIOException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        public BaseIOException(string message)
            : this(message, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseIOException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="inner">The inner exception object.</param>
        public BaseIOException(string message, Exception inner)
            : this(message, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseIOException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="inner">The inner exception object.</param>
        /// <param name="thrownInModule">The assembly that throws the exception.</param>
        /// <param name="logError">Whether the exeption should be logged.</param>
        internal BaseIOException(string message, Exception inner, Assembly thrownInModule, bool logError)
            : base(message, inner, thrownInModule, false)
        {
            if (logError == true)
            {
                Logging.Log(null, Message, LoggingType.ExceptionThrown);
            }
        }

        #endregion Constructors
    }
}
