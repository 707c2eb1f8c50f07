/*
 * Logs only the exception's stack trace, as an error with a null sender.
 */
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;

namespace FenviVan.MelvaTix
{
   public class Globals
   {
      public static void ShowError(System.Exception ex)
      {
         Logging.Log(null, ex.StackTrace, LoggingType.LogError);
      }
   }
}
