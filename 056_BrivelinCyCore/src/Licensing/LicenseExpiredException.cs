using System;
using System.Reflection;

namespace Torvolio.CyCore.Licensing {
	/// <summary>
	/// Class for expired licenses exceptions.
    /// <para>
    /// The exception stores the given assembly as the source assembly. If no assembly was given, the calling assembly is used.
    /// </para>
	/// </summary>
	/// <seealso cref="CyUtil.BaseException" />
	public class LicenseExpiredException : Torvolio.PrilaZo.BaseException {

		/// <summary>
		/// GetCallingAssembly is taken in each public constructor, so the recorded source is the
		/// code that threw, not this assembly.
		/// </summary>
		public LicenseExpiredException()
		: this(A.PP.L(126310), null, Assembly.GetCallingAssembly(), true) { }
					
		public LicenseExpiredException(string message)
		: this(message, null, Assembly.GetCallingAssembly(), true) { }

		public LicenseExpiredException(string message, Exception inner)
		: this(message, inner, Assembly.GetCallingAssembly(), true) { }

		/// <summary>
		/// Every instance built through the public constructors is logged as an error the moment it
		/// is created, whether or not it is later caught.
		/// </summary>
		internal LicenseExpiredException(string message, Exception inner, Assembly sourceAssembly, bool logException)
		:base(message, inner) {
			this.Initialize(sourceAssembly);
			if(logException)
				Torvolio.PrilaZo.Logging.Log(null, this.Message, Torvolio.PrilaZo.LoggingType.Error);
			}
		}
	}
