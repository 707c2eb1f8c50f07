namespace Torvolio.PrilaZo
{
  using System;
  using System.Reflection;

  /// <summary>
  /// Not-supported member of the BaseException family carrying no extra data. The calling assembly
  /// is captured by each public constructor, and logging happens once in the internal constructor,
  /// with the base told not to log.
  /// </summary>
  public class BaseNotSupportedException : BaseException
  {
    public BaseNotSupportedException () : this(String.Empty, null, Assembly.GetCallingAssembly(), true) {
    }

    public BaseNotSupportedException(String message)
      : this(message, null, Assembly.GetCallingAssembly(), true) {
    }

    public BaseNotSupportedException(String message, Exception inner)
      : this(message, inner, Assembly.GetCallingAssembly(), true) {
    }

    internal BaseNotSupportedException(String message, System.Exception inner, Assembly callingAssembly, bool log)
      : base(message, inner, callingAssembly, false) {
      if (log) {
        Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
      }
    }
  }
}
