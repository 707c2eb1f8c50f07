namespace Torvolio.PrilaZo
{
    using System;
    using System.Collections;
    using System.Text;

    /// <summary>
    /// This class provides simple exception handling.
    /// </summary>
    public class ExceptionStack
    {
        #region Properties

        /// <summary>
        /// Indicates whether exceptions on the stack or the process aborted flag indicate that any error occurred.
        /// ComposeMessage returns a message containing the error messages.
        /// </summary>
        public bool HasErrors
        {
            get { return exceptions.Count > 0 || processAborted; }
        }

        /// <summary>
        /// Sets or retrievs a value.
        /// </summary>
        public bool ProcessAborted
        {
            get { return processAborted; }
            set { processAborted = value; }
        }

        /// <summary>
        /// Gets the exceptions list.
        /// </summary>
        public Stack Exceptions
        {
            get { return exceptions; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Resets this instance.
        /// </summary>
        public void Reset()
        {
            processAborted = false;
            exceptions.Clear();
        }


        /// <summary>
        /// Composes a message of all exceptions.
        /// </summary>
        /// <param name="message">A given message.</param>
        /// <param name="outputLines">ouput limits the lines in the string, that will be returned</param>
        /// <returns>The error string composed of all exceptions in the stack.</returns>
        public string ComposeMessage(string message, int outputLines = 0)
        {
            StringBuilder errorString = new StringBuilder(message);

            // Empty line
            errorString.Append(Environment.NewLine);

            if (exceptions.Count == 0)
            {
                // Empty line
                errorString.Append(Environment.NewLine);
                errorString.Append(ResourceHelper.GetString("Exception9100"));
            }
            else
            {
                // Exceptions added to the stack.
                IEnumerator enumerator = exceptions.GetEnumerator();

                int errNo = 0;

                while (enumerator.MoveNext())
                {
                    if (enumerator.Current is Exception)
                    {
                        // Empty line
                        errorString.Append(Environment.NewLine);

                        if ((enumerator.Current as BaseUserException) != null)
                        {
                            // Locale message
                            errorString.Append((enumerator.Current as BaseUserException).LocalizedUserMessage);
                        }
                        else // unknown exception
                        {
                            errorString.Append((enumerator.Current as Exception).Message);
                        }

                        errNo++;

                        if (outputLines != 0 && outputLines == errNo)
                        {
                            errorString.Append(Environment.NewLine);
                            errorString.Append("und weitere " + (exceptions.Count - errNo).ToString() + " Fehler.");
                            break;
                        }
                    }
                }
            }

            return errorString.ToString();
        }

        #endregion Methods

        #region Fields

        private bool processAborted = false;

        private readonly Stack exceptions = new Stack();

        #endregion Fields
    }
}
