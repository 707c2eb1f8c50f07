using System;
using System.Reflection;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// Raised for wall intersection errors. Every public constructor logs the message as an error.
    /// </summary>
    public class BaseWallIntersectionException : BaseException
    {
        #region construction

        /// <summary>
        /// Default constructor.
        /// </summary>
        public BaseWallIntersectionException()
            : this(string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Constructor which forwards message as parameter.
        /// </summary>
        /// <param name="message">Exception message</param>
        public BaseWallIntersectionException(string message)
            : this(message, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Constructor which forwards message and inner exception as parameters.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="inner">Inner exception.</param>
        public BaseWallIntersectionException(string message, Exception inner) :
            this(message, inner, Assembly.GetCallingAssembly(), true)
        { 
        }

        /// <summary>
        /// Constructor which forwards message and inner exception as parameters.
        /// </summary>
        /// <param name="message">Exception message.</param>
        /// <param name="inner">Inner exception.</param>
        /// <param name="callingAssembly">Setting information of which assembly thrown exception.</param>
        /// <param name="log">Gets/sets an indication whether exception shall be automatically logged.</param>
        internal BaseWallIntersectionException(string message, Exception inner, Assembly callingAssembly,
            bool log)
            : base(message, inner)
        {
            // Initialize base object data from first non system assembly.
            base.Initialize(callingAssembly);

            if (log)
            {
                // Logging happens in the constructor, so an exception that is created but never
                // thrown is still logged.
                Logging.Log(null, this.Message, LoggingType.Error);
            }
        }

        #endregion
    }
}
