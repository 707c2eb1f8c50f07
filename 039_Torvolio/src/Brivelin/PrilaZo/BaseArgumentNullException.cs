/*
 * Argument-null exception whose public constructors record the calling assembly and all lead to
 * one internal constructor. That constructor passes log as false to the base argument exception
 * and then logs here when asked, so the base does not log the same exception a second time.
 */
using System.Reflection;

namespace Brivelin.PrilaZo
{
    public class BaseArgumentNullException : BaseArgumentException
    {
        #region Constructors
        public BaseArgumentNullException()
            : this(string.Empty, string.Empty, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// The parameter name comes first here, which is the reverse of the base class order of
        /// message then name, and the message is left empty.
        /// </summary>
        public BaseArgumentNullException(string paramName)
            : this(paramName, string.Empty, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// The arguments are in the order name then message, so callers must not swap them when
        /// moving from BaseArgumentException.
        /// </summary>
        public BaseArgumentNullException(string paramName, string message)
            : this(paramName, message, Assembly.GetCallingAssembly(), true)
        {
        }
        
        /// <summary>
        /// Internal Ctor
        /// </summary>
        internal BaseArgumentNullException(string paramName, string message, Assembly throwingAsm, bool log)
            : base(message, paramName, null, throwingAsm, false)
        {
            if (log)
                Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
        }
        #endregion
    }
}
