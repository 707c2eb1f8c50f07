/*
 * Argument exception in the BaseException family that adds a parameter name to the text report.
 * Each public constructor captures the assembly that called it and forwards to the internal
 * constructor, which stores the name and then writes the single log entry itself.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.Reflection;
  using System.Text;

  public class BaseArgumentException : BaseException
  {
    public BaseArgumentException () : this(String.Empty, String.Empty, null, Assembly.GetCallingAssembly (), true) {
    }

    public BaseArgumentException(String message)
      : this(message, String.Empty, null, Assembly.GetCallingAssembly(), true) {
    }

    public BaseArgumentException(String message, Exception inner)
      : this(message, String.Empty, inner, Assembly.GetCallingAssembly(), true) {
    }
    public BaseArgumentException(String message, String paramName)
      : this(message, paramName, null, Assembly.GetCallingAssembly(), true) {
    }

    public BaseArgumentException(String message, String paramName, Exception inner)
      : this(message, paramName, inner, Assembly.GetCallingAssembly(), true) {
    }

    /// <summary>
    /// The base is passed log=false so only one entry is written. paramName is set before logging
    /// because Message returns the ToString report, which prints ParamName.
    /// </summary>
    internal BaseArgumentException(String message, String paramName, Exception inner, Assembly callingAssembly, bool log) : base(message, inner, callingAssembly, false) {
      this.paramName = paramName;

      if (log) {
        Logging.Log (null, this.Message, LoggingType.ExceptionThrown);
      }
    }

    /// <summary>
    /// Adds a "Parameter:" line after the base report; an empty name gives an empty line.
    /// </summary>
    public override String ToString() {
      StringBuilder sb = new StringBuilder(base.ToString());
      sb.AppendFormat("Parameter: {0}{1}", this.ParamName, Environment.NewLine);

      return sb.ToString();
    }

    public String ParamName {
      get {
        return this.paramName;
      }
    }

    private String paramName;
  }
}
