/*
 * LogWriter that writes entries to a file with a fixed name under the local storage path from
 * GlobalConfig. A session opens and truncates the file with InitializeLogEntries, writes through
 * WriteLine and closes it with FinalizeLogEntries, and lines written outside a session are
 * dropped.
 */
namespace Torvolio.PrilaZo
{
  using System;
  using System.IO;

  public class NVIDIALogFileWriter : LogWriter
  {
    public static String GetLogFileName()
    {
      return System.IO.Path.Combine(GlobalConfig.GetLocalStoragePath(true), FileName);
    }

    public override void InitializeLogEntries()
    {
      // An empty name means the file could not be located or created, so nothing is opened;
      // WriteLine then does nothing unless an earlier writer is still open.
      String fileName = GetLogFile();
      if (String.IsNullOrEmpty(fileName))
      {
        return;
      }

      // Closing an earlier writer first keeps two handles from being open on the same file.
      if (writer != null)
      {
        writer.Flush();
        writer.Close();
      }

      // [WARNING] Overwrite existing log file
      writer = new StreamWriter(fileName, false);
    }

    public override void WriteLine(String logEntry)
    {
      if (writer != null)
      {
        writer.WriteLine(logEntry);
      }
    }

    public override void FinalizeLogEntries()
    {
      if (writer != null)
      {
        writer.Flush();
        writer.Close();
        writer = null;
      }
    }

    private static String GetLogFile()
    {
      try
      {
        String logFile = GetLogFileName();

        // If the log file exists then we're done
        if (File.Exists(logFile))
          return logFile;

        // Creates the empty file. Its directory must already exist, and any IO error falls through
        // to the catch.
        FileStream stream = new FileStream(logFile, FileMode.OpenOrCreate, FileAccess.ReadWrite);
        stream.Close();

        return logFile;
      }
      catch (Exception)
      {
        // fail silently
        return String.Empty;
      }
    }

    private StreamWriter writer; // Log output
    private const String FileName = "nvidia.log"; // Filename to open
  }
}
