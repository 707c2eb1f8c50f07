/*
 * Exception that carries a second, user-facing text alongside the technical message and adds it to
 * the report as an "Output:" line. Most constructors forward the calling assembly to the internal
 * constructor, which stores that text before it logs once.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.Reflection;
  using System.Text;

  public class BaseUserException : BaseException
  {
    public BaseUserException () : this(String.Empty, String.Empty, null, Assembly.GetCallingAssembly(), true) {
    }

    public BaseUserException(String message)
      : this(message, String.Empty, null, Assembly.GetCallingAssembly(), true) {
    }

    public BaseUserException(String message, Exception inner)
      : this(message, String.Empty, inner, Assembly.GetCallingAssembly(), true) {
    }

    public BaseUserException(String message, String localizedUserMessage)
      : this(message, localizedUserMessage, null, Assembly.GetCallingAssembly(), true) {
    }

    /// <summary>
    /// Calls Exception's constructor through the public BaseException overload, so Initialize is
    /// skipped, the assembly lines stay blank and no log entry is written.
    /// </summary>
    public BaseUserException(String message, String localizedUserMessage, Exception inner)
      : base(message, inner) {
      this.localizedUserMessage = localizedUserMessage;
    }

    /// <summary>
    /// The user text must be set before logging, because the logged Message is the ToString report
    /// that prints it.
    /// </summary>
    internal BaseUserException(String message, String localizedUserMessage, Exception inner, System.Reflection.Assembly callingAssembly, bool log) : base(message, inner, callingAssembly, false) {
      this.localizedUserMessage = localizedUserMessage;

      if (log) {
        Logging.Log (null, this.Message, LoggingType.ExceptionThrown);
      }
    }

    /// <summary>
    /// When no user text was given, the Output line is printed empty.
    /// </summary>
    public override String ToString() {
      StringBuilder sb = new StringBuilder(base.ToString());
      sb.AppendFormat("Output: {0}{1}", LocalizedUserMessage, Environment.NewLine);

      return sb.ToString();
    }

    public String LocalizedUserMessage {
      get {
        return this.localizedUserMessage;
      }
    }

    private readonly String localizedUserMessage;
  }
}
