/*
 * Builds an exception whose Message is a multi-line report: on construction it records the calling
 * and entry assemblies' name, location, version and file time, and it can log itself. The internal
 * constructor is the common path, and derived types pass false for its logging and log after their
 * own setup.
 */
using System;
namespace Brivelin.PrilaZo
{

	public class BaseException : Exception
	{

		#region Variables

		private string _classProjectLocation = string.Empty;
		private string _classProjectFileTimeStamp = string.Empty;
		private string _classProjectVersionNumber = string.Empty;
		private string _classProjectFullName = string.Empty;

		private string _mainProjectFullName = string.Empty;
		private string _mainProjectLocation = string.Empty;

		#endregion

		#region Constructors

		// Default constructor for default exception
		public BaseException() : this(string.Empty, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		// Overload constructors
		public BaseException(string message) : this(message, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{

		}

		/// <summary>
		/// This overload goes straight to Exception and skips Initialize, so all six assembly
		/// fields keep their empty defaults and nothing is logged.
		/// </summary>
		public BaseException(string message, Exception inner) : base(message, inner)
		{

		}

		internal BaseException(string message, Exception inner, System.Reflection.Assembly callingAssembly, bool logException) : base(message, inner)
		{
			this.Initialize(callingAssembly);

			if (logException)
			{
				if (GlobalConfig.LoggingLevel != LoggingLevelFlags.Default)
				{
					// this.Message runs ToString, so Initialize must already have filled the
					// fields; a derived ToString that reads its own fields would see them unset at
					// this point.
					Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
				}
			}
		}

		#endregion

		#region Overide Methods

		/// <summary>
		/// Each AppendFormat fills one format with a value and Environment.NewLine, and the main
		/// location reuses format 672 from the class location line. base.Message is read rather
		/// than Message, because Message calls this method and would recurse without end.
		/// </summary>
		public override string ToString()
		{
			var st = new System.Text.StringBuilder();
			st.AppendFormat(A.YZ.L(467), DateTime.Now, Environment.NewLine);
			st.AppendFormat(A.YZ.L(532), this.GetType(), Environment.NewLine);
			st.AppendFormat(A.YZ.L(567), _classProjectFullName, Environment.NewLine);
			st.AppendFormat(A.YZ.L(602), _classProjectVersionNumber, Environment.NewLine);
			st.AppendFormat(A.YZ.L(637), _classProjectFileTimeStamp, Environment.NewLine);
			st.AppendFormat(A.YZ.L(672), _classProjectLocation, Environment.NewLine);
			st.AppendFormat(A.YZ.L(707), _mainProjectFullName, Environment.NewLine);
			st.AppendFormat(A.YZ.L(672), _mainProjectLocation, Environment.NewLine);
			st.AppendFormat(A.YZ.L(742), base.Message, Environment.NewLine);
			return st.ToString();
		}

		#endregion

		#region Properties

		public sealed override string Message
		{
			get
			{
				return ToString();
			}
		}

		#endregion

		#region Protected Methods

		protected void Initialize(System.Reflection.Assembly callingAssembly)
		{
			// GetEntryAssembly can return null, so callingAssembly stands in; if both are null the
			// main fields stay empty.
			var mainAssembly = System.Reflection.Assembly.GetEntryAssembly() ?? callingAssembly;

			if (mainAssembly == null)
			{
				_mainProjectFullName = string.Empty;
				_mainProjectLocation = string.Empty;
			}
			else
			{
				_mainProjectFullName = mainAssembly.FullName;
				_mainProjectLocation = mainAssembly.CodeBase.Replace(A.YZ.L(777), string.Empty);
			}

			// With no calling assembly the class fields are cleared and the method returns before
			// CodeBase or the version is read.
			if (callingAssembly == null)
			{
				_classProjectLocation = string.Empty;
				_classProjectFileTimeStamp = string.Empty;
				_classProjectVersionNumber = string.Empty;
				_classProjectFullName = string.Empty;
				return;
			}

			_classProjectLocation = callingAssembly.CodeBase.Replace(A.YZ.L(777), string.Empty);
			_classProjectFileTimeStamp = GetAssemblyFileTime(callingAssembly).ToString();
			_classProjectVersionNumber = callingAssembly.GetName().Version.ToString();
			_classProjectFullName = callingAssembly.FullName;
		}

		protected static System.Reflection.Assembly GetMainAssembly()
		{
			var assembly = System.Reflection.Assembly.GetEntryAssembly();
			if (assembly == null)
				return System.Reflection.Assembly.GetCallingAssembly();
			else
				return assembly;
		}

		/// <summary>
		/// Any failure reading the file time, such as an assembly with an empty Location, yields
		/// DateTime.MaxValue so building the exception does not throw.
		/// </summary>
		protected static DateTime GetAssemblyFileTime(System.Reflection.Assembly assembly)
		{
			try
			{
				return System.IO.File.GetLastWriteTime(assembly.Location);
			}
			catch
			{
				return DateTime.MaxValue;
			}
		}

		#endregion

	}

}
