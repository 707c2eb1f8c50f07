namespace Torvolio.PrilaZo {
	/// <summary>
	/// An abstract class that defines the interface for classes capable to write log entries.
	/// </summary>
	public abstract class LogWriter {

		/// <summary>
		/// Initializes the log entries, when necessary.
		/// </summary>
		public abstract void InitializeLogEntries();

		/// <summary>
		/// Writes a log entry (line) to the current log.
		/// </summary>
		/// <param name="logEntry">The log entry (line) to put in.</param>
		public abstract void WriteLine(string logEntry);

		/// <summary>
		/// Finalizes the log entries, when necessary.
		/// </summary>
		public abstract void FinalizeLogEntries();
	}

}
