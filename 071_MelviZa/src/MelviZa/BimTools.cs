/*
 * Initialize runs the tool registration step inside a try block; if it throws, the message and
 * stack trace go to the error log and the exception is not rethrown.
 */
using System;
using Torvolio.PrilaZo;

namespace MelviZa
{
    /// <summary>
    /// Liefert nach Bedarf Werkzeuge für das BIM-Zusatzmodul
    /// </summary>
    public class BimTools
    {
        private static void RegisterTools()
        {
        }

        public static void Initialize()
        {
            try
            {
                RegisterTools();
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.Message + ex.StackTrace, LoggingType.Error);
            }
        }
    }
}
