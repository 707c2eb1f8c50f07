/*
 * An exception that carries two failures: the primary one as InnerException and a later one as
 * NestedException. ToString prints the type, the message and the text of both exceptions between
 * start and end markers. Serialization stores NestedException under its own key, and the protected
 * constructor reads it back.
 */
namespace b
{
    using System;
    using System.Runtime.Serialization;
    using System.Security;
    using System.Security.Permissions;

    [Serializable]
    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        private Exception ns;
        private const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";

        protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // Reads the value that GetObjectData stores under the same key; if the two names
            // differ, GetValue throws during deserialization.
            this.NestedException = (Exception) info.GetValue("NestedException", typeof(Exception));
        }

        public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException) : base(message, innerException)
        {
            this.NestedException = nestedException;
        }

        public override string ToString()
        {
            string nestedText;
            string innerText;
            string part;
            // A null inner or nested exception prints as an empty section instead of throwing.
            if (base.InnerException != null)
            {
                innerText = base.InnerException.ToString();
            }
            else
            {
                innerText = string.Empty;
            }
            if (this.NestedException != null)
            {
                nestedText = this.NestedException.ToString();
            }
            else
            {
                nestedText = string.Empty;
            }
            object[] args = new object[4];
            // GetType gives the runtime type, so a derived exception shows its own name in the
            // first placeholder.
            Type type = base.GetType();
            args[0] = type;
            if (base.Message != null)
            {
                part = base.Message;
            }
            else
            {
                part = string.Empty;
            }

            args[1] = part;
            if (innerText != null)
            {
                part = innerText;
            }
            else
            {
                part = string.Empty;
            }

            args[2] = part;
            if (nestedText != null)
            {
                part = nestedText;
            }
            else
            {
                part = string.Empty;
            }

            args[3] = part;
            // formatString takes the four arguments in order: type, message, inner text, nested
            // text.
            return string.Format(formatString, args);
        }

        [SecurityCritical]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The base fields are written first, then the nested exception that the serialization
            // constructor reads back.
            base.GetObjectData(info, context);
            info.AddValue("NestedException", this.NestedException, typeof(Exception));
        }

        public Exception NestedException
        {
            get
            {
                return this.ns;
            }
            set
            {
                this.ns = value;
            }
        }
    }
}
