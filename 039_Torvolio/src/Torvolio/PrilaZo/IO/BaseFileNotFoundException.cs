namespace Torvolio.PrilaZo.IO
{
    using System;
    using System.Reflection;
    using System.Text;

    /// <summary>
    /// This class implements an exception to signal the result of a file not found
    /// exception.
    /// </summary>
    public class BaseFileNotFoundException : BaseException
    {
        #region Constructors

        /// <summary>Initializes a new instance of the BaseFileNotFoundException class.
        /// </summary>
        public BaseFileNotFoundException()
            : this(string.Empty, string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the BaseFileNotFoundException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        public BaseFileNotFoundException(string message)
            : this(message, string.Empty, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the BaseFileNotFoundException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="inner">The inner exception.</param>
        public BaseFileNotFoundException(string message, Exception inner)
            : this(message, string.Empty, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the BaseFileNotFoundException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="fileName">The name of the file not found.</param>
        public BaseFileNotFoundException(string message, string fileName)
            : this(message, fileName, null, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes a new instance of the BaseFileNotFoundException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="fileName">The name of the file not found.</param>
        /// <param name="inner">An inner exception.</param>
        public BaseFileNotFoundException(string message, string fileName, Exception inner)
            : this(message, fileName, inner, Assembly.GetCallingAssembly(), true)
        {
        }

        /// <summary>
        /// Initializes the instance of the BaseFileNotFoundException class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="fileName">The name of the file not found.</param>
        /// <param name="inner">An inner exception.</param>
        /// <param name="thrownInModule">The assembly in which the exception was thrown.</param>
        /// <param name="logError">Whether the exception should be logged.</param>
        internal BaseFileNotFoundException(string message, string fileName, Exception inner, Assembly thrownInModule, bool logError)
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
        /// Gets the name of the file not found.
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
