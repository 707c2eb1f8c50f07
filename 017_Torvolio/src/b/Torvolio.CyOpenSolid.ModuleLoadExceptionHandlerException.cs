namespace b
{
    using System;
    using System.Runtime.Serialization;
    using System.Security;
    using System.Security.Permissions;

    /// <summary>
    /// Carries both the load failure (InnerException) and a second failure raised while handling it
    /// (NestedException).
    /// </summary>
    [Serializable]
    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        private Exception ns;
        private const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";

        protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // The key must match the one written in GetObjectData, or deserialization fails.
            this.NestedException = (Exception) info.GetValue("NestedException", typeof(Exception));
        }

        public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException) : base(message, innerException)
        {
            this.NestedException = nestedException;
        }

        /// <summary>
        /// Null parts become empty strings so the format never prints "null" and both sections
        /// always appear.
        /// </summary>
        public override string ToString()
        {
            string str;
            string str2;
            string str3;
            if (base.InnerException != null)
            {
                str2 = base.InnerException.ToString();
            }
            else
            {
                str2 = string.Empty;
            }
            if (this.NestedException != null)
            {
                str = this.NestedException.ToString();
            }
            else
            {
                str = string.Empty;
            }
            object[] args = new object[4];
            Type type = base.GetType();
            args[0] = type;
            if (base.Message != null)
            {
                str3 = base.Message;
            }
            else
            {
                str3 = string.Empty;
            }

            args[1] = str3;
            if (str2 != null)
            {
                str3 = str2;
            }
            else
            {
                str3 = string.Empty;
            }

            args[2] = str3;
            if (str != null)
            {
                str3 = str;
            }
            else
            {
                str3 = string.Empty;
            }

            args[3] = str3;
            // Same text as formatString, kept inline.
            return string.Format("\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n", args);
        }

        [SecurityCritical]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // The nested exception is stored explicitly because the base class serializes only
            // InnerException.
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
