/*
 * Represents a failed license check. Each public constructor records the calling assembly and logs
 * on construction through the internal constructor.
 */
namespace Torvolio.PrilaZo.Licensing
{

	public class LicensingValidationException : BaseException
	{

		/// <summary>
		/// For example, WrongAppId looks up the resource string "strWrongAppId".
		/// </summary>
		public LicensingValidationException(LicensingValidationType type) : this(GetDefaultMessage(type), null, System.Reflection.Assembly.GetCallingAssembly(), true) { }
		public LicensingValidationException(string message) : this(message, null, System.Reflection.Assembly.GetCallingAssembly(), true) { }
		public LicensingValidationException(string message, System.Exception inner) : this(message, inner, System.Reflection.Assembly.GetCallingAssembly(), true) { }
		/// <summary>
		/// Passing doLog as false skips the log entry; the public constructors always pass true.
		/// </summary>
		internal LicensingValidationException(string message, System.Exception inner, System.Reflection.Assembly callingAssembly, bool doLog) : base(message, inner)
		{
			Initialize(callingAssembly);
			if (doLog)
			{
				Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
			}
		}


		private static System.String GetDefaultMessage(LicensingValidationType type)
		{
			return ResourceHelper.GetString("str" + type.ToString());
		}
	}

}
