using System;
using System.Text;
using System.Reflection;

namespace Brivelin.PrilaZo
{
    /// <summary>
    /// The exception that is thrown when the value of an argument is outside the allowable range of values as defined by the invoked method.
    /// </summary>
    public class BaseArgumentOutOfRangeException : BaseArgumentException
    {
        /// <summary>
        /// The invalid argument value
        /// </summary>
        private object actualValue;
        #region Constructors
        public BaseArgumentOutOfRangeException()
            : this(string.Empty, null, string.Empty, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// As in BaseArgumentNullException, the parameter name comes before the message in these
        /// overloads.
        /// </summary>
        public BaseArgumentOutOfRangeException(string paramName)
            : this(paramName, null, string.Empty, Assembly.GetCallingAssembly(), true)
        {
        }

        public BaseArgumentOutOfRangeException(string paramName, string message)
            : this(paramName, null, message, Assembly.GetCallingAssembly(), true)
        {
        }

        public BaseArgumentOutOfRangeException(string paramName, object actualValue, string message)
            : this(paramName, actualValue, message, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Passes log false to the base, so only this constructor logs, and at most once.
        /// </summary>
        internal BaseArgumentOutOfRangeException(string paramName, object actualValue, string message, Assembly throwingAsm, bool log)
            : base(message, paramName, null, throwingAsm, false)
        {
            this.actualValue = actualValue;
            if (log)
                Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
        }
        #endregion

        #region Implementation
        public override string ToString()
        {
            // A newline is always added; the actual value line follows only when ActualValue is
            // not null.
            StringBuilder strBld = new StringBuilder(base.ToString());
            strBld.Append(Environment.NewLine);
            if (ActualValue != null)
                strBld.AppendFormat(A.YZ.L(426), ActualValue.ToString(), Environment.NewLine);
            return strBld.ToString();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the value of the argument that caused the exception
        /// </summary>
        public object ActualValue
        {
            get { return actualValue; }
        }
        #endregion
    }
}
