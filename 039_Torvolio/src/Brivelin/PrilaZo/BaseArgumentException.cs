using System;
using System.Text;
using System.Reflection;

namespace Brivelin.PrilaZo
{
    /// <summary>
    /// The exception that is thrown when an argument does not meet the parameter specification of the invoked method.
    /// </summary>
    public class BaseArgumentException : BaseException
    {
        /// <summary>
        /// Name of the invalid parameter...
        /// </summary>
        private string paramName;

        #region Constructors
        /// <summary>
        /// GetCallingAssembly is read in each public constructor so that the assembly recorded is
        /// the one that threw, not this library.
        /// </summary>
        public BaseArgumentException()
            : this(string.Empty, string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        public BaseArgumentException(string message)
            : this(message, string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        public BaseArgumentException(string message, Exception inner)
            : this(message, string.Empty, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        public BaseArgumentException(string message, string paramName)
            : this(message, paramName, null, Assembly.GetCallingAssembly(), true)
        {
        }

        public BaseArgumentException(string message, string paramName, Exception inner)
            : this(message, paramName, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Internal Ctor
        /// </summary>
        internal BaseArgumentException(string message, string paramName, Exception inner, Assembly throwingAsm, bool log)
         : base(message, inner, throwingAsm, false)
        {
            this.paramName = paramName;
            if (log)
                Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
        }
        #endregion

        #region Implementation
        /// <summary>
        /// Returns a string representation of the exception, including information about the invalid parameter.
        /// </summary>
        public override string ToString()
        {
            // Appends the parameter name and a newline to the base text, using the format string
            // at key 391.
            StringBuilder strBld = new StringBuilder(base.ToString());
            StringBuilder strBldResult = strBld.AppendFormat(A.YZ.L(391), ParamName, Environment.NewLine);
            return strBld.ToString();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the name of the invalid parameter
        /// </summary>
        public string ParamName
        {
            get {return paramName;}
        }
        #endregion
    }
}
