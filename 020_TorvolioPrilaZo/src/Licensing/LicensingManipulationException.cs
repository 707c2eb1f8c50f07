/*
 * Represents a detected license manipulation. Each public constructor records the calling assembly
 * and forwards to the internal one, which logs the message as a thrown exception as soon as the
 * object is built, whether or not it is then thrown.
 */
namespace Torvolio.PrilaZo.Licensing
{

	public class LicensingManipulationException : BaseException
	{
		/// <summary>
		/// The message comes from resources under "str" followed by the enum member's name.
		/// </summary>
		public LicensingManipulationException(LicensingManipulationType type) : this(GetDefaultMessage(type), null, System.Reflection.Assembly.GetCallingAssembly(), true) { }
		public LicensingManipulationException(string message) : this(message, null, System.Reflection.Assembly.GetCallingAssembly(), true) { }
		public LicensingManipulationException(string message, System.Exception inner) : this(message, inner, System.Reflection.Assembly.GetCallingAssembly(), true) { }

		/// <summary>
		/// Passing doLog as false lets code in this assembly build the exception without writing a
		/// log entry.
		/// </summary>
		internal LicensingManipulationException(string message, System.Exception inner, System.Reflection.Assembly callingAssembly, bool doLog) : base(message, inner)
		{
			Initialize(callingAssembly);
			if (doLog)
			{
				Logging.Log(null, this.Message, LoggingType.ExceptionThrown);
			}
		}

		private static System.String GetDefaultMessage(LicensingManipulationType type)
		{
			return ResourceHelper.GetString("str" + type.ToString());
		}
	}

}
