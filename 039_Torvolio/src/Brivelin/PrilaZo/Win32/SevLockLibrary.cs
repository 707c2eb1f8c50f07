// Stand-in for the SevLock licence key library that SevLockApi and SevLockHelper call: the library is outside
// code and is not here. It finds no key and registers nothing, so every licence check through it refuses.
using System;

namespace Torvolio.PrilaZo.Win32
{
	public sealed partial class SevLockApi
	{
		// The library's paths of the hott signature files are hidden strings of its own: none is made up here
		// (they decrypt to an empty path, so no hott file is found).
		internal static readonly string h_FILE64SIG = "#h_FILE64SIG";
		internal static readonly string s_FILESIG = "#s_FILESIG";

		/// <summary>The library's application manager: there is none without the library.</summary>
		internal static IDisposable AM = null;

		/// <summary>1 for a student key; no key is read here.</summary>
		internal static int bStudent = 0;

		/// <summary>The user info of a key: its extra info value and, for a dated key, the days left.</summary>
		internal sealed class SL_INFO
		{
			public long orExpInfoL = -1;
			public bool bWithDate = false;
			public int trialPeriodLeft = -1;

			public int GetTrialPeriodLeft()
			{
				return trialPeriodLeft;
			}
		}

		/// <summary>What the key holds: its office line, the company name and the licence key.</summary>
		internal static class SLKeyInfo
		{
			public static bool II = false;
			public static string IIE = null;
			public static string KN = null;
			public static string LK = null;
		}

		/// <summary>Opens the library's access for an application with the length of its trial in days (the
		/// opening construction plug-in's licence queries): without the library it answers as StartUp does, which
		/// finds no key.</summary>
		public static int InitializeAccess(string appID, int trialDays)
		{
			return StartUp(appID);
		}

		/// <summary>The user info of the key behind the handle: none without the library.</summary>
		internal static SL_INFO GetUserInfo(int handle)
		{
			return null;
		}

		/// <summary>True when a protection key (the Matrix dongle) answers.</summary>
		internal static bool FindRegKey()
		{
			return CheckKeyData();
		}

		/// <summary>Reads the licence of the Matrix dongle; true when it could be read.</summary>
		internal static bool HMInitalize()
		{
			return CheckKeyData() && InitMatrix(string.Empty) == 0;
		}

		/// <summary>Which of the key's application lists holds appID: 0 for the dongle, -1 when no key answers.</summary>
		internal static void GetSLKeyUsedAppNumberExHot(string appID, ref int appListNumber)
		{
			appListNumber = FindRegKey() ? 0 : -1;
		}
	}

	public sealed partial class SevLockHelper
	{
		/// <summary>The loaded key library, which checks an application id against its key.</summary>
		internal interface ISevLockLibrary
		{
			bool CheckAppID(string appID);
		}

		/// <summary>The key library: not here, so none is loaded.</summary>
		internal static ISevLockLibrary sl_lib = null;

		/// <summary>Whether the key library holds a registration of this machine: never without it.</summary>
		internal static bool IsRegistered()
		{
			return false;
		}
	}
}
