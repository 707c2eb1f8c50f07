/*
 * Defines the exception thrown for an invalid solid, which logs its own message as an error while
 * it is being constructed. The public constructors pass the caller's assembly, no solid and
 * logging turned on. The internal constructor lets library code attach a solid or turn logging
 * off.
 */
using Torvolio.PrilaZo;

using System;
using System.Reflection;

#region Diagnostics

using Trace = System.Diagnostics.Trace;

#endregion

namespace Torvolio.CySolid
{
    public class InvalidSolidException : BaseException
    {
        #region Constructors

        /// <summary>
        /// GetCallingAssembly is evaluated inside each public constructor, so the assembly passed
        /// to Initialize belongs to the code that created the exception.
        /// </summary>
        public InvalidSolidException()
            : this(String.Empty, null, null, Assembly.GetCallingAssembly(), true)
        {
        }

        public InvalidSolidException(String message)
            : this(message, null, null, Assembly.GetCallingAssembly(), true)
        {
        }

        public InvalidSolidException(String message, Exception inner)
            : this(message, inner, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// The log entry uses this.Message after the base constructor has set it. The solid is null
        /// when the exception comes from a public constructor.
        /// </summary>
        internal InvalidSolidException(String message, Exception inner, Solid solid, Assembly assembly, Boolean logging)
            : base(message, inner)
        {
            base.Initialize(assembly);

            if (logging == true)
            {
                Logging.Log(solid, this.Message, LoggingType.Error);
            }
        }

        #endregion
    }
}
