namespace Torvolio.PrilaZo {
	/// <summary>
	/// A log writer implementation that writes to the debugger instance.
	/// </summary>
	public class LogDebugWriter : LogWriter {
		/// <summary>
		/// Initializes the log entries, when necessary.
		/// </summary>
		public override void InitializeLogEntries() {
			// intentionally left blank
		}

		/// <summary>
		/// Writes a log entry (line) to the current log.
		/// </summary>
		/// <param name="logEntry">The log entry (line) to put in.</param>
		public override void WriteLine(string logEntry) {
			// Debug.WriteLine is conditional on DEBUG, so in builds without that symbol this
			// writer outputs nothing.
			System.Diagnostics.Debug.WriteLine(logEntry);
		}

		/// <summary>
		/// Finalizes the log entries, when necessary.
		/// </summary>
		public override void FinalizeLogEntries() {
			// intentionally left blank
		}
	}

}
