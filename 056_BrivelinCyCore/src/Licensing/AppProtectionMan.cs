using System;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The application's protection manager: it sets the version flags from the application's
	/// licence component and enables a special edition whose key it can verify. The SevLock key
	/// library that the licence component asks is not here (see its stand-in in PrilaZo), so no
	/// licence and no special edition key verifies: the application runs as an expired demo and
	/// every special edition is refused.
	/// </summary>
	internal class AppProtectionMan
	{
		/// <summary>
		/// The verified special edition; null while none is enabled.
		/// </summary>
		internal static object protCl;

		/// <summary>
		/// Enables the special edition when its key verifies; no key verifies (see the class).
		/// </summary>
		internal void SetSpecialEdition(string key, string name)
		{
			Logging.Log(this, "Special edition \"" + name + "\" refused: its key can't be verified.", LoggingType.Warning);
			protCl = null;
		}

		/// <summary>
		/// Sets the version flags from the licence the application's licence component finds.
		/// </summary>
		internal void ReadGlobalVersionFlags()
		{
			Application.a_.SetVersionInformation();
		}
	}
}
