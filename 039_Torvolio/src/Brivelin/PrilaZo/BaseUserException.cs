/*
 * Adds a localized user-facing message to BaseException and appends it as the report's last line.
 * Most constructors go through the internal one, which stores the field before logging so the
 * logged Message already contains it.
 */
using System;
namespace Brivelin.PrilaZo
{

	public class BaseUserException : BaseException
	{

		#region Variables

		private readonly string _localizedUserMessage;

		#endregion

		#region Constructors

		// Default constructor for default exception
		public BaseUserException() : this(string.Empty, string.Empty, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		// Overload constructors
		public BaseUserException(string message) : this(message, string.Empty, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		public BaseUserException(string message, Exception inner) : this(message, string.Empty, inner, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		public BaseUserException(string message, string localizedUserMessage) : this(message, localizedUserMessage, null, System.Reflection.Assembly.GetCallingAssembly(), true)
		{
		}

		/// <summary>
		/// This overload uses BaseException's public two-argument constructor, so it records no
		/// assembly details and does not log.
		/// </summary>
		public BaseUserException(string message, string localizedUserMessage, Exception inner) : base(message, inner)
		{
			_localizedUserMessage = localizedUserMessage;
		}

		/// <summary>
		/// Passing false to the base matters here: base logging would call this class's ToString
		/// before _localizedUserMessage is assigned.
		/// </summary>
		internal BaseUserException(string message, string localizedUserMessage, Exception inner, System.Reflection.Assembly callingAssembly, bool logException) : base(message, inner, callingAssembly, false)
		{
			_localizedUserMessage = localizedUserMessage;

			if (logException)
			{
				Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
			}
		}

		#endregion

		#region Overide Methods

		/// <summary>
		/// Because Message calls ToString, this override also changes Message and the logged text;
		/// a null localized message is appended as empty.
		/// </summary>
		public override string ToString()
		{
			var st = new System.Text.StringBuilder(base.ToString());
			st.AppendFormat(A.YZ.L(794), this.LocalizedUserMessage, Environment.NewLine);
			return st.ToString();
		}

		#endregion

		#region Properties

		public string LocalizedUserMessage
		{
			get
			{
				return _localizedUserMessage;
			}
		}

		#endregion

	}

}
