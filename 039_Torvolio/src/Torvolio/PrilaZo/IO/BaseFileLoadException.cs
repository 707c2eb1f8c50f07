namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Reflection;
    using System.Text;

    /// <summary>
    /// Signals any file load exception.
    /// </summary>
    public class BaseFileLoadException : BaseException
    {
        #region Constructors

        /// <summary>
        /// Initializes the instance of the BaseFileLoadException class.
        /// </summary>
        public BaseFileLoadException()
            : this(string.Empty, string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseFileLoadException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        public BaseFileLoadException(string message)
            : this(message, string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseFileLoadException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="inner">The inner exception.</param>
        public BaseFileLoadException(string message, Exception inner)
            : this(message, string.Empty, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseFileLoadException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="fileName">The name of the file that could not be loaded.</param>
        public BaseFileLoadException(string message, string fileName)
            : this(message, fileName, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseFileLoadException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="fileName">The name of the file that could not be loaded.</param>
        /// <param name="inner">The inner exception.</param>
        public BaseFileLoadException(string message, string fileName, Exception inner)
            : this(message, fileName, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseFileLoadException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="fileName">The name of the file that could not be loaded.</param>
        /// <param name="inner">The inner exception object.</param>
        /// <param name="thrownInModule">The assembly that throws the exception.</param>
        /// <param name="logError">Whether the exeption should be logged.</param>
        internal BaseFileLoadException(string message, string fileName, Exception inner, Assembly thrownInModule, bool logError)
            : base(message, inner, thrownInModule, false)
        {
            this.fileName = fileName;

            if (logError == true)
            {
                Logging.Log(null, Message, LoggingType.ExceptionThrown);
            }
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Returns a string representation of the exception..
        /// </summary>
        /// <returns>A string containing the class name, stack trace and a message.</returns>
        public override string ToString()
        {
            StringBuilder tmp = new StringBuilder(base.ToString());

            tmp.AppendFormat("File: {0}{1}", this.FileName, Environment.NewLine);

            return tmp.ToString();
        }

        #endregion Methods

        #region Properties

        /// <summary>
        /// Gets the file name of the file which could not be loaded.
        /// </summary>
        public string FileName
        {
            get { return fileName; }
        }

        #endregion Properties

        #region Fields

        private string fileName;

        #endregion Fields
    }
}
