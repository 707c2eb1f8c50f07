/*
 * Null-argument variant of BaseArgumentException. Its public constructors take paramName first and
 * message second, and the base call swaps them into the (message, paramName) order. The entry is
 * logged once here, with the base told not to log.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.Reflection;

  public class BaseArgumentNullException : BaseArgumentException
  {
    public BaseArgumentNullException() : this(String.Empty, String.Empty, System.Reflection.Assembly.GetCallingAssembly (), true) {
    }

    public BaseArgumentNullException(String paramName)
      : this(paramName, String.Empty, System.Reflection.Assembly.GetCallingAssembly(), true) {
    }

    public BaseArgumentNullException(String paramName, String message)
      : this(paramName, message, System.Reflection.Assembly.GetCallingAssembly(), true) {
    }

    internal BaseArgumentNullException( String paramName, String message, System.Reflection.Assembly callingAssembly, bool log) : base(message, paramName, null, callingAssembly, false) {

      if (log) {
        Logging.Log (null, this.Message, LoggingType.ExceptionThrown);
      }
    }
  }
}
