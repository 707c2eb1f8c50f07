/*
 * Out-of-range argument exception that adds an optional actual value to the BaseArgumentException
 * report. Its public constructors take paramName first and forward it, together with the calling
 * assembly, to the internal constructor.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.Reflection;
  using System.Text;

  public class BaseArgumentOutOfRangeException : BaseArgumentException
  {
    public BaseArgumentOutOfRangeException() : this(String.Empty, null, String.Empty, System.Reflection.Assembly.GetCallingAssembly (), true) {
    }

    public BaseArgumentOutOfRangeException(String paramName)
      : this(paramName, null, String.Empty, System.Reflection.Assembly.GetCallingAssembly(), true) {
    }

    public BaseArgumentOutOfRangeException(String paramName, String message) : this(paramName, null, message, System.Reflection.Assembly.GetCallingAssembly(), true) {
    }

    public BaseArgumentOutOfRangeException(String paramName, Object actualValue, String message)
      : this(paramName, actualValue, message, System.Reflection.Assembly.GetCallingAssembly(), true) {
    }

    /// <summary>
    /// The base is told not to log. actualValue is stored before the log call because Message
    /// renders ToString, which reads ActualValue.
    /// </summary>
    internal BaseArgumentOutOfRangeException(String paramName, Object actualValue, String message, System.Reflection.Assembly callingAssembly, bool log) : base(message, paramName, null, callingAssembly, false) {
      this.actualValue = actualValue;

      if (log) {
        Logging.Log (null, this.Message, LoggingType.ExceptionThrown);
      }
    }

    /// <summary>
    /// Adds a blank line after the parameter line, then an "Actual value:" line only when a value
    /// was given; a null value adds nothing more.
    /// </summary>
    public override String ToString() {
      StringBuilder sb = new StringBuilder(base.ToString());
      sb.Append(Environment.NewLine);

      if (ActualValue != null) {
        sb.AppendFormat("Actual value: {0}{1}", ActualValue.ToString (), Environment.NewLine);
      }

      return sb.ToString();
    }

    public Object ActualValue {
      get {
        return this.actualValue;
      }
    }

    private Object actualValue;
  }
}
