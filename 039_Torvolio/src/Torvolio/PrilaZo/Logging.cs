using System;
using System.Reflection;

namespace Torvolio.PrilaZo {

	/// <summary>
	/// Implements a static class for logging.
	/// </summary>
	public sealed class Logging {
		/// <summary>
		/// Created lazily on first use and always a LogFileWriter.
		/// </summary>
		private static LogWriter logWriter;
		private const string UnassignedString = @"<not assigned>";
		private const string LineBreak = @">>>------------------------------";
		private const string LineSeparatorFormatString = @">>> {0}";
		private const string LineEnd = @"------------------------------<<<";

		/// <summary>
		/// Initializes a new instance of the <see cref="Logging"/> class.
		/// </summary>
		private Logging() {
		}

		/// <summary>
		/// Gets an instance of the <see cref="LogWriter"/> class.
		/// </summary>
		/// <value>Instance of <see cref="LogWriter"/>.</value>
		private static LogWriter Instance {
			get {
				if (logWriter == null) {
					// Uses the same lock object as the Log methods.
					lock (typeof(LogWriter)) {
						logWriter = new LogFileWriter();
					}
				}
				return logWriter;
			}
		}

		/// <overloads>
		/// Logs a message.
		/// </overloads>
		/// <summary>
		/// Logs a message with default <see cref="LoggingType.Unspecified"/> logging type.
		/// </summary>
		/// <param name="sender">Sender of the information.</param>
		/// <param name="message">Message text.</param>
		public static void Log(object sender, string message) {
			// GetCallingMethodName takes stack frame 2, which is the caller of this public
			// overload. Adding another wrapper layer between the caller and this call would report
			// the wrong method.
			Log(sender, GetCallingMethodName(), message, LoggingType.Unspecified);
		}

		/// <overloads>
		/// Logs a message.
		/// </overloads>
		/// <summary>
		/// Logs a message with custom <see cref="LoggingType"/> logging type.
		/// </summary>
		/// <param name="sender">Sender of the information.</param>
		/// <param name="message">Message text.</param>
		/// <param name="logType">Sets a particular <see cref="LoggingType"/> type.</param>
		public static void Log(object sender, string message, LoggingType logType) {
			Log(sender, GetCallingMethodName(), message, logType);
		}

		/// <summary>
		/// Logs a message with custom <see cref="LoggingType"/> logging type.
		/// </summary>
		/// <param name="sender">Sender of the information.</param>
		/// <param name="method">Origin of message.</param>
		/// <param name="message">Message text.</param>
		/// <param name="logType">Sets a particular <see cref="LoggingType"/> type.</param>
		public static void Log(object sender, string method, string message, LoggingType logType) {
			// Each entry opens, writes and closes the file. The lock keeps entries from concurrent
			// threads from interleaving.
			lock (typeof(LogWriter)) {
				try {
					Instance.InitializeLogEntries();
					Instance.WriteLine(LineBreak);
					Instance.WriteLine(string.Format(Logging.LineSeparatorFormatString, DateTime.Now));
					Instance.WriteLine(Logging.LineBreak);
					Instance.WriteLine(string.Format("Sender: {0}", (sender != null) ? sender.GetType().FullName : Logging.UnassignedString));
					Instance.WriteLine(string.Format("Method: {0}", method));
					Instance.WriteLine(string.Format("Details:{0}{1}", Environment.NewLine, message));

					// The current stack trace is added only at verbose level, and never for
					// Information entries.
					if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose && logType != LoggingType.Information) {
						Instance.WriteLine(string.Format("StackTrace:{0}{1}", Environment.NewLine, Environment.StackTrace));
					}
					Instance.WriteLine(Logging.LineEnd);
				}
				finally {
					// Runs even if a write throws, so the file is always closed after each entry.
					Instance.FinalizeLogEntries();
				}
			}
		}


		/// <overloads>
		/// Logs an exception.
		/// </overloads>
		/// <summary>
		/// Logs an exception with default <see cref="LoggingType.ExceptionCaught"/> log type.
		/// </summary>
		/// <param name="sender">Sender of information.</param>
		/// <param name="exception">Instance of exception.</param>
		public static void Log(object sender, Exception exception) {
			Log(sender, GetCallingMethodName(), exception, LoggingType.ExceptionCaught);
		}

		/// <overloads>
		/// Logs an exception.
		/// </overloads>
		/// <summary>
		/// Logs an exception.
		/// </summary>
		/// <param name="sender">Sender of information.</param>
		/// <param name="exception">Instance of exception.</param>
		/// <param name="logType">Sets a particular <see cref="LoggingType"/> type.</param>
		public static void Log(object sender, Exception exception, LoggingType logType) {
			Log(sender, GetCallingMethodName(), exception, logType);
		}

		/// <summary>
		/// Logs an exception with default <see cref="LoggingType.ExceptionCaught"/> log type.
		/// </summary>
		/// <param name="sender">Sender of information.</param>
		/// <param name="method">Origin of message.</param>
		/// <param name="exception">Instance of exception.</param>
		public static void Log(object sender, string method, Exception exception) {
			Log(sender, method, exception, LoggingType.ExceptionCaught);
		}

		/// <summary>
		/// Logs an exception.
		/// </summary>
		/// <param name="sender">Sender of information.</param>
		/// <param name="method">Origin of message.</param>
		/// <param name="exception">Instance of exception.</param>
		/// <param name="logType">Sets a particular <see cref="LoggingType"/> type.</param>
		public static void Log(object sender, string method, Exception exception, LoggingType logType) {
			lock (typeof(LogWriter)) {
				try {
					Instance.InitializeLogEntries();
					Instance.WriteLine(LineBreak);
					Instance.WriteLine(string.Format(Logging.LineSeparatorFormatString, DateTime.Now));
					Instance.WriteLine(Logging.LineBreak);
					Instance.WriteLine(string.Format("Sender: {0}", (sender != null) ? sender.GetType().FullName : Logging.UnassignedString));
					Instance.WriteLine(string.Format("Method: {0}", method));
					// The exception must not be null. Its type, message and inner chain are
					// written unconditionally.
					Instance.WriteLine(string.Format("Exception: {0}", exception.GetType().FullName));
					Instance.WriteLine(string.Format("Details:{0}{1}", Environment.NewLine, exception.Message));
					System.IO.FileNotFoundException fileNotFoundException = exception as System.IO.FileNotFoundException;
					if (fileNotFoundException != null) {
						Instance.WriteLine(string.Format("File: {0}", fileNotFoundException.FileName));
					}
					System.Reflection.ReflectionTypeLoadException reflectionTypeLoadException = exception as System.Reflection.ReflectionTypeLoadException;
					if (reflectionTypeLoadException != null) {
						foreach (System.Exception loaderException in reflectionTypeLoadException.LoaderExceptions) {
							Instance.WriteLine(string.Format("LoaderException: {0}", loaderException));
						}
					}

					// Writes the whole inner exception chain, outermost first.
					if (exception.InnerException != null) {
						// ReSharper disable once PossibleNullReferenceException
						WriteInnerExceptionData(exception.InnerException);
					}

					FindLineNumbers(exception);

					// The exception's own stack trace and the FusionLog are written only at
					// verbose level.
					if (GlobalConfig.LoggingLevel == LoggingLevelType.Verbose) {
						Instance.WriteLine(string.Format("StackTrace:{0}{1}", Environment.NewLine, exception.StackTrace));
						if (fileNotFoundException != null) {
							Instance.WriteLine(string.Format("FusionLog:{0}{1}", Environment.NewLine, fileNotFoundException.FusionLog));
						}
					}
					Instance.WriteLine(Logging.LineEnd);
				}
				finally {
					Instance.FinalizeLogEntries();
				}
			}
		}

		/// <summary>
		/// Logs a serialization information.
		/// </summary>
		/// <param name="sender">Objecsender of information.</param>
		/// <param name="info">Serialization info.</param>
		/// <param name="context">Serialization context.</param>
		public static void LogSerilizationData(object sender, System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) {
			lock (typeof(LogWriter)) {
				try {
					Instance.InitializeLogEntries();
					Instance.WriteLine(LineBreak);
					Instance.WriteLine(string.Format(Logging.LineSeparatorFormatString, DateTime.Now));
					Instance.WriteLine(Logging.LineBreak);
					Instance.WriteLine(string.Format("Sender: {0}", (sender != null) ? sender.GetType().FullName : Logging.UnassignedString));

					if (info != null) {
						Instance.WriteLine(@"");
						Instance.WriteLine(string.Format(@"SerializationInfo ({0} entries):", info.MemberCount));
						System.Runtime.Serialization.SerializationInfoEnumerator enumerator = info.GetEnumerator();
						while (enumerator.MoveNext()) {
							System.Runtime.Serialization.SerializationEntry entry = enumerator.Current;
							Instance.WriteLine(string.Format(@"- {0} ({1}): {2}", entry.Name, entry.ObjectType.FullName, entry.Value));
						}
					}

					// Loader and writer details are written only when the streaming context
					// carries this library's SerializationContext.
					if (context.Context is Torvolio.PrilaZo.Serialization.SerializationContext torvolioSerializationContext) {
						Instance.WriteLine(@"");
						Instance.WriteLine(string.Format(@"SerializationContext (FileVersion {0}.{1}) :", torvolioSerializationContext.FileVersionHigh, torvolioSerializationContext.FileVersionLow));
						if (torvolioSerializationContext.CurrentLoader != null) {
							Torvolio.PrilaZo.IO.ITorvolioLoader torvolioLoader = torvolioSerializationContext.CurrentLoader as Torvolio.PrilaZo.IO.ITorvolioLoader;
							if (torvolioLoader != null) {
								Instance.WriteLine(string.Format(@"Loader: {0} (v{1}.{2})", torvolioLoader.Name, torvolioLoader.VersionHigh, torvolioLoader.VersionLow));
							}
							else {
								Instance.WriteLine(string.Format(@"Loader: {0} (no version info)", torvolioSerializationContext.CurrentLoader.Name));
							}
						}
						if (torvolioSerializationContext.CurrentWriter != null) {
							Torvolio.PrilaZo.IO.ITorvolioWriter torvolioWriter = torvolioSerializationContext.CurrentWriter as Torvolio.PrilaZo.IO.ITorvolioWriter;
							if (torvolioWriter != null) {
								Instance.WriteLine(string.Format(@"Writer: {0} (v{1}.{2})", torvolioWriter.Name, torvolioWriter.VersionHigh, torvolioWriter.VersionLow));
							}
							else {
								Instance.WriteLine(string.Format(@"Writer: {0} (no version info)", torvolioSerializationContext.CurrentWriter.Name));
							}
						}
					}

					Instance.WriteLine(Logging.LineEnd);
				}
				finally {
					Instance.FinalizeLogEntries();
				}
			}

 		}

		/// <summary>
		/// Recurses to the innermost exception. Each level adds one "Inner:" block with its type
		/// and message.
		/// </summary>
		private static void WriteInnerExceptionData(Exception e) {
			if (e == null) {
				return;
			}
			Instance.WriteLine(string.Format("Inner:{0}[{1}]{0}{2}", Environment.NewLine, e.GetType(), e.Message));
			if (e.InnerException != null) {
				WriteInnerExceptionData(e.InnerException);
			}
		}

		private static void FindFilesInExceptions(Exception e) {
			FindFilesInExceptions(e,"");
		}

		private static void FindFilesInExceptions(Exception e, string marker) {
			string sepLine = new string('*', 80);

			if (e.InnerException != null) {
				FindFilesInExceptions(e.InnerException, marker + @"  ");
			}

			if (!string.IsNullOrEmpty(e.StackTrace)) {
				// Separate lines
				string[] stackTraceLines = e.StackTrace.Split(new string[] { " at " }, StringSplitOptions.RemoveEmptyEntries);

				foreach (string line in stackTraceLines) {
					if (string.IsNullOrEmpty(line.Trim())) {
						continue;
					}
					// Found something that may contain a line number
					string[] nameAndLine = line.Trim().Split(new string[] {" in "}, StringSplitOptions.RemoveEmptyEntries);
					string methodName = nameAndLine[0];

					if (nameAndLine.Length == 2) {
						bool validLineFound = true;
						if (nameAndLine[1].Contains(@"line")) {
							nameAndLine = nameAndLine[1].Trim().Split(new string[] { @"line" }, StringSplitOptions.RemoveEmptyEntries);
						}
						else {
							if (nameAndLine[1].Contains(@"Zeile")) {
								nameAndLine = nameAndLine[1].Trim().Split(new string[] { @"Zeile" }, StringSplitOptions.RemoveEmptyEntries);
							}
							else {
								validLineFound = false;
							}
						}
						if (validLineFound) {
							string fileName = nameAndLine[0];
							string lineNumberString = nameAndLine[1].Trim().TrimEnd(new char[] { '.' });
							try {
								// ReSharper disable once UnusedVariable
								int number = int.Parse(lineNumberString);
							}
							catch (FormatException) {
							}
						}
					}
				}
			}
		}

		private static void FindLineNumbers(Exception e) {
		}

		private static string GetCallingMethodName() {
			// Frame 0 is this method, frame 1 is the Log overload, and frame 2 is that overload's
			// caller. The index depends on this exact call depth.
			MethodBase callingMethod = new System.Diagnostics.StackTrace().GetFrame(2).GetMethod();
			return string.Format(@"{0}.{1}", callingMethod.DeclaringType.FullName, callingMethod.Name);
		}
	}

}
