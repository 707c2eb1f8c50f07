/*
 * Exception for detected license manipulation whose construction itself writes the message to the
 * log. Each public constructor records the assembly that called it and forwards to the internal
 * constructor with logging switched on.
 */
using Torvolio.PrilaZo.Resources;
using System;
using System.Reflection;

namespace Torvolio.PrilaZo.Licensing
{
    /// <summary>
    /// Provides exception data for the Licensing.LicensingManipulation error event.  
    /// </summary>
    public class LicensingManipulationException : BaseException
    {
        public LicensingManipulationException(LicensingManipulationType type) : this(FormatMessage(type), null, Assembly.GetCallingAssembly(), true)
        {
        }

        public LicensingManipulationException(string message) : this(message, null, Assembly.GetCallingAssembly(), true)
        {
        }

        public LicensingManipulationException(string message, Exception inner) : this(message, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        internal LicensingManipulationException(string message, Exception inner, Assembly source, bool logException) : base(message, inner)
        {
            Initialize(source);

            if (logException)
            {
                Logging.Log(null, Message, LoggingType.ExceptionThrown);
            }
        }

        /// <summary>
        /// Builds the resource key by prefixing the enum member's name with str, so a member named
        /// Foo is looked up as strFoo.
        /// </summary>
        private static string FormatMessage(LicensingManipulationType type)
        {
            return ResourceHelper.GetString($"str{type}");
        }
    }
}
