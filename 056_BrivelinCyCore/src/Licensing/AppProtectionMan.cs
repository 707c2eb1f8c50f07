using System;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The application's protection manager: it sets the version flags from the licence and
	/// enables a special edition whose key it can verify. The licence service (the SevLock
	/// library the licence component asks) is not part of this build, so no licence and no
	/// special edition key can be verified: the application runs as an expired demo and every
	/// special edition is refused.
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
		/// Sets the version flags: without a verified licence the version is a demo whose trial has ended.
		/// </summary>
		internal void ReadGlobalVersionFlags()
		{
			Application.Version.TrialDaysLeft = 0;
			Application.Version.Demo = true;
		}
	}
}
