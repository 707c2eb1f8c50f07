/*
 * Subclass of BaseException with no added state; its three public constructors send the caller's
 * assembly and true to the internal constructor.
 */
using System;
namespace Brivelin.PrilaZo
{

	public class BaseNullReferenceException : BaseException
	{
		#region Constructors

		// Default constructor for default exception
		public BaseNullReferenceException() : this(string.Empty, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		// Overload constructors
		public BaseNullReferenceException(string message) : this(message, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		public BaseNullReferenceException(string message, Exception inner) : this(message, inner, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		/// <summary>
		/// Giving the base false suppresses its level-checked logging, leaving this body to log
		/// whenever logException is set.
		/// </summary>
		internal BaseNullReferenceException(string message, Exception inner, System.Reflection.Assembly callingAssembly, bool logException) : base(message, inner, callingAssembly, false)
		{
			if (logException)
			{
				Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
			}
		}

		#endregion
	}

}
