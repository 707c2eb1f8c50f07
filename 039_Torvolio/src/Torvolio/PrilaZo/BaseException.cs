/*
 * Root of an exception family whose text report describes the calling assembly and the entry
 * assembly. Derived constructors pass the assembly that called them to the internal constructor,
 * which fills six string fields through Initialize and can log. Message is overridden to return
 * the whole ToString report, and MessageString returns the plain text. Subclasses pass log=false
 * and log after setting their own fields, so their extra lines appear in the entry.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.Globalization;
  using System.Reflection;
  using System.Text;

  public class BaseException : Exception
  {
    public BaseException () : this(String.Empty, null, System.Reflection.Assembly.GetCallingAssembly(), true) {
    }

    public BaseException(String message)
      : this(message, null, System.Reflection.Assembly.GetCallingAssembly(), true) {
    }

    /// <summary>
    /// Goes straight to Exception and skips Initialize, so every assembly field stays null and
    /// prints blank in the report; nothing is logged.
    /// </summary>
    public BaseException(String message, Exception inner)
      : base(message, inner) {
    }

    /// <summary>
    /// Initialize runs before the log call, so the logged Message already contains the assembly
    /// lines.
    /// </summary>
    internal BaseException(String message, Exception inner, Assembly callingAssembly, bool log) : base (message, inner) {
      Initialize(callingAssembly);

      if (log && GlobalConfig.LoggingLevel != LoggingLevelType.DoNotLog) {
        Logging.Log (null, this.Message, LoggingType.ExceptionThrown);
      }
    }

    /// <summary>
    /// The timestamp is taken each time the report is built, not when the exception was created.
    /// </summary>
    public override string ToString() {
      StringBuilder sb = new StringBuilder();
      sb.AppendFormat("Exception occured on {0} in :{1}", DateTime.Now, Environment.NewLine);
      sb.AppendFormat("Type:      {0}{1}", this.GetType(), Environment.NewLine);
      sb.AppendFormat("Assembly:  {0}{1}", this.assemblyFullName, Environment.NewLine);
      sb.AppendFormat("Version:   {0}{1}", this.assemblyVersion, Environment.NewLine);
      sb.AppendFormat("FileTime:  {0}{1}", this.callingAssemblyFileTime, Environment.NewLine);
      sb.AppendFormat("CodeBase:  {0}{1}", this.callingAssemblyCodeBase, Environment.NewLine);
      sb.AppendFormat("Called by: {0}{1}", this.mainAssemblyFullName, Environment.NewLine);
      sb.AppendFormat("CodeBase:  {0}{1}", this.mainAssemblyCodeBase, Environment.NewLine);
      sb.AppendFormat("Message:   {0}{1}", base.Message, Environment.NewLine);

      return sb.ToString();
    }

    /// <summary>
    /// Sealed, so the Message of every subclass is its full ToString report, including the subclass
    /// lines. ToString reads base.Message, Exception's stored text, which keeps the two from
    /// calling each other.
    /// </summary>
    public sealed override String Message {
      get {
        return this.ToString();
      }
    }

    /// <summary>
    /// The text passed to the constructor, without the report around it.
    /// </summary>
    public String MessageString {
      get { 
        return base.Message;
      }
    }

    /// <summary>
    /// Fills the six report fields. When there is no entry assembly and callingAssembly is null,
    /// everything falls back to empty strings.
    /// </summary>
    protected void Initialize(Assembly callingAssembly) {
      // With no entry assembly the calling assembly passed in stands in as the main program.
      Assembly mainAssembly = Assembly.GetEntryAssembly() ?? callingAssembly;
      if (mainAssembly == null) {
        this.mainAssemblyFullName = String.Empty;
        this.mainAssemblyCodeBase = String.Empty;
      } else {
        this.mainAssemblyFullName = mainAssembly.FullName;
        this.mainAssemblyCodeBase = mainAssembly.CodeBase.Replace("file:///", String.Empty);
      }

      if (callingAssembly == null) {
        this.callingAssemblyCodeBase = String.Empty;
        this.callingAssemblyFileTime = String.Empty;
        this.assemblyVersion = String.Empty;
        this.assemblyFullName = String.Empty;
      } else {
        this.callingAssemblyCodeBase = callingAssembly.CodeBase.Replace("file:///", String.Empty);
        // The file time is formatted with the invariant culture; when it cannot be read it shows
        // DateTime.MaxValue.
        this.callingAssemblyFileTime = GetAssemblyFileTime(callingAssembly).ToString(CultureInfo.InvariantCulture);
        this.assemblyVersion = callingAssembly.GetName().Version.ToString();
        this.assemblyFullName = callingAssembly.FullName;
      }
    }

    /// <summary>
    /// Falls back to the assembly that called this method when the process has no entry assembly.
    /// </summary>
    protected static Assembly GetMainAssembly() {
      Assembly mainAssembly = Assembly.GetEntryAssembly();
      if (mainAssembly == null) {
        return Assembly.GetCallingAssembly();
      } else {
        return mainAssembly;
      }
    }

    /// <summary>
    /// Any failure, such as an empty Location, returns DateTime.MaxValue instead of throwing.
    /// </summary>
    protected static DateTime GetAssemblyFileTime(Assembly assembly) {
      try {
        return System.IO.File.GetLastWriteTime(assembly.Location);
      } catch {
        return DateTime.MaxValue;
      }
    }

    private String callingAssemblyCodeBase;
    private String callingAssemblyFileTime;
    private String assemblyVersion;
    private String assemblyFullName;
    private String mainAssemblyCodeBase;
    private String mainAssemblyFullName;
  }
}
