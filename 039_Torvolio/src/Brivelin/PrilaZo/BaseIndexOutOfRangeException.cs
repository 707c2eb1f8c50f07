/*
 * Thin subclass of BaseException whose three public constructors capture the caller's assembly and
 * ask for logging of the finished report.
 */
using System;
namespace Brivelin.PrilaZo
{

	public class BaseIndexOutOfRangeException : BaseException
	{

		#region Constructors

		// Default constructor for default exception
		public BaseIndexOutOfRangeException() : this(string.Empty, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		// Overload constructors
		public BaseIndexOutOfRangeException(string message) : this(message, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		public BaseIndexOutOfRangeException(string message, Exception inner) : this(message, inner, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		/// <summary>
		/// The base gets false, so it neither logs nor checks GlobalConfig.LoggingLevel; logging
		/// happens here whenever logException is true.
		/// </summary>
		internal BaseIndexOutOfRangeException(string message, Exception inner, System.Reflection.Assembly callingAssembly, bool logException) : base(message, inner, callingAssembly, false)
		{
			if (logException)
			{
				Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
			}
		}

		#endregion

	}

}
