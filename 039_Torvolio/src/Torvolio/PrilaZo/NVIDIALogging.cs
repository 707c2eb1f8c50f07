/*
 * Static facade that writes one message or exception description to a single shared log file
 * writer. Each call runs a full open-write-close cycle under a lock on typeof(LogWriter), and
 * because opening truncates the file, the file holds only the most recent entry. The writer is
 * created lazily on first use.
 */
namespace Torvolio.PrilaZo
{
  using System;

  public sealed class NVIDIALogging
  {
    private NVIDIALogging()
    {
    }

    public static void Log(String message)
    {
      // The finally block closes the file even if a write throws.
      lock (typeof(LogWriter))
      {
        try
        {
          NVIDIALog.InitializeLogEntries();
          NVIDIALog.WriteLine(String.Format("Info:{0}{1}", Environment.NewLine, message));
        }
        finally
        {
          NVIDIALog.FinalizeLogEntries();
        }
      }
    }

    public static void Log(Exception exception)
    {
      lock (typeof(LogWriter))
      {
        try
        {
          NVIDIALog.InitializeLogEntries();
          NVIDIALog.WriteLine(String.Format("Exception: {0}", exception.GetType().FullName));
          NVIDIALog.WriteLine(String.Format("Details:{0}{1}", Environment.NewLine, exception.Message));

          // For a missing-file error, the name of the missing file is added.
          System.IO.FileNotFoundException fileNotFoundException = exception as System.IO.FileNotFoundException;
          if (fileNotFoundException != null)
          {
            NVIDIALog.WriteLine(String.Format("File: {0}", fileNotFoundException.FileName));
          }

          // For a type-load failure, every loader exception is written with its full ToString
          // text.
          System.Reflection.ReflectionTypeLoadException reflTypeException = exception as System.Reflection.ReflectionTypeLoadException;
          if (reflTypeException != null)
          {
            foreach (Exception loaderEx in reflTypeException.LoaderExceptions)
            {
              NVIDIALog.WriteLine(String.Format("LoaderException: {0}", loaderEx));
            }
          }

        }
        finally
        {
          NVIDIALog.FinalizeLogEntries();
        }
      }
    }

    private static NVIDIALogFileWriter NVIDIALog
    {
      get
      {
        // The null check runs outside the lock. The Log methods already hold this same lock, and
        // monitors are re-entrant, so the nested lock does not block them.
        if (_NVIDIALog == null)
        {
          lock (typeof(LogWriter))
          {
            _NVIDIALog = new NVIDIALogFileWriter();
          }
        }

        return _NVIDIALog;
      }
    }

    private static NVIDIALogFileWriter _NVIDIALog;
  }
}
