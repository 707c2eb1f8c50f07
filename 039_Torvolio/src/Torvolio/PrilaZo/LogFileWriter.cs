using System;
using System.IO;

namespace Torvolio.PrilaZo {

	/// <summary>
	/// A log writer implementation that writes a log entry into a log file.
	/// </summary>
	public class LogFileWriter : LogWriter {
		/// <summary>
		/// The writer is open only between InitializeLogEntries and FinalizeLogEntries and is null
		/// otherwise, so WriteLine outside that pair is silently dropped.
		/// </summary>
		private StreamWriter streamWriter;
		private const string LogFileName = "app.log";

		/// <summary>
		/// Gets the name of the Log file.
		/// </summary>
		/// <returns>Complete path to log file.</returns>
		public static string GetLogFileName() {
			return System.IO.Path.Combine(GlobalConfig.GetLocalStoragePath(true), LogFileName);
		}

		/// <summary>
		/// Initializes the log entries, when necessary.
		/// </summary>
		public override void InitializeLogEntries() {
			// An empty name means the log file could not be found or created. The entry is then
			// lost instead of raising an error in the caller.
			string fileName = GetLogFile();
			if (fileName == null || fileName.Length == 0) {
				return;
			}
			// A writer left open by an earlier Initialize call is flushed and closed first, so
			// this instance never holds two handles on the file.
			if (this.streamWriter != null) {
				this.streamWriter.Flush();
				this.streamWriter.Close();
			}
			// Opens in append mode, so each logged entry adds to the end of the existing file.
			this.streamWriter = new StreamWriter(fileName, true);
		}

		/// <summary>
		/// Writes a log entry (line) to the current log.
		/// </summary>
		/// <param name="logEntry">The log entry (line) to put in.</param>
		public override void WriteLine(string logEntry) {
			if (this.streamWriter!= null) {
				this.streamWriter.WriteLine(logEntry);
			}
		}

		/// <summary>
		/// Finalizes the log entries, when necessary.
		/// </summary>
		public override void FinalizeLogEntries() {
			if (this.streamWriter != null) {
				this.streamWriter.Flush();
				this.streamWriter.Close();
				this.streamWriter = null;
			}
		}

		/// <summary>
		/// Returns an empty string on any failure, so that logging never throws back into the code
		/// being logged.
		/// </summary>
		private static string GetLogFile() {
			try {
				string logFileName = GetLogFileName();
				if (System.IO.File.Exists(logFileName)) {
					return logFileName;
				}
				// OpenOrCreate creates an empty file that the StreamWriter can then append to.
				FileStream fileStream = new System.IO.FileStream(logFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
				fileStream.Close();
				return logFileName;
			}
			catch (Exception) {
				// Gracefully ignore and return an empty file name.
				return String.Empty;
			}
		}
	}

}
