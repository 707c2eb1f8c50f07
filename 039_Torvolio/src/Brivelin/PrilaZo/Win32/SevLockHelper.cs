/*
 * Decides the application's license state from a protection key or a key file and exposes it
 * through static accessors. Callers pass an application ID to InitializeAccess, IsLicensed,
 * TrialDaysLeft or WithDate, which run InitSevlock to probe connection types in turn. Then either
 * an HH instance built by FindHottKey supplies check codes, or SevLockApi user info does. The
 * outcome is kept in orExpInfoL and pushed to SevLockApi.SetExpired. All calls share static state:
 * the chosen connection type, the cached HH instance and the key fragments built lazily by
 * DigInOutConfigValue.
 */
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using System.Windows.Forms;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Summary description for SevLockHelper.
	/// </summary>
	public sealed partial class SevLockHelper
	{
		public SevLockHelper()
		{
		}

		#region 変数定義

		/// <summary>
		/// Stays -1 until InitializeAccess sets it, from the LiCHK code mapping or from SL_INFO;
		/// UserOtherInfoL reads it back.
		/// </summary>
		private static long orExpInfoL = -1;
		/// <summary>
		/// Makes FindHottKey call SetLineAndVersion at most once, and is also FindHottKey's result
		/// when neither branch matches.
		/// </summary>
		private static bool mbGetOfficePN = false;
		/// <summary>
		/// A non-null value selects the HH path in InitializeAccess, TrialDaysLeft and
		/// CheckUnderLic (see IsHott); it is created once in FindHottKey and then reused.
		/// </summary>
		internal static HH chs = null;

		#endregion 変数定義

		#region Hot Key Load

		/// <summary>
		/// An empty value tells DigInOutConfigValue to build the fragments; FindHottKey appends to
		/// it on every pass through its parsing branch.
		/// </summary>
		private static string strHot = "";
		private static string Skey1 = "";
		/// <summary>
		/// Limits the key error dialog in InitSevlock to one showing per process.
		/// </summary>
		private static bool mbEraseMessage = false;
		/// <summary>
		/// -1 means the app list number has not been looked up yet; GetSLKeyUsedAppNumberExHot
		/// fills it by ref.
		/// </summary>
		private static int miAppListNumber = -1;
		/// <summary>
		/// -1 makes InitSevlock try every probe; once a probe succeeds, only that probe number runs
		/// on later calls.
		/// </summary>
		private static int mconConType = -1;
		private static string mstrUserCompany = null;
		/// <summary>
		/// CreateBackDoor returns true only when this equals miBackDoorKey.
		/// </summary>
		private static int miBackDoorValue = -1;
		private static int miBackDoorKey = 44618;

		#endregion Hot Key Load

		#region パブリック プロパティ

		public static bool InitializeAccess(string appID, int trialPeriod)
		{
			try
			{
				if (CreateBackDoor())
				{
					return true;
				}

				int initRes = InitSevlock(appID);
				if (initRes < 0)
				{
					return false;
				}

				// chs クラスは、hott 用
				if (chs != null)
				{
					int ery = chs.LiCHK(appID);
					// Only five codes are mapped, e.g. LiCHK returning 247 stores 29, which
					// CheckUnderLic then returns directly; any other code leaves orExpInfoL
					// unchanged.
					switch (ery)
					{
						case 0: orExpInfoL = 0; break;
						case 246: orExpInfoL = 28; break;
						case 247: orExpInfoL = 29; break;
						case 248: orExpInfoL = 30; break;
						case 270: orExpInfoL = 26; break;
					}

					if (ery > 0)
					{
						// A positive check code marks the license expired unless MasCHK accepts
						// the app ID; zero or a negative code clears the expired flag.
						if (chs.MasCHK(appID)) SevLockApi.SetExpired(0); else { int res = SevLockApi.SetExpired(1); }
					}
					else
					{
						int res = SevLockApi.SetExpired(0);
					}

					return true;
				}

				SevLockApi.SL_INFO slpInfo = SevLockApi.GetUserInfo(initRes);

				if (slpInfo == null) { return false; }

				orExpInfoL = slpInfo.orExpInfoL;

				{
					if (slpInfo.bWithDate)
					{
						// A dated license with, say, -1 days left is marked expired; 0 or more
						// days clears the flag.
						if ((int)slpInfo.GetTrialPeriodLeft() < 0)
						{
							int res = SevLockApi.SetExpired(1);
						}
						else
						{
							int res = SevLockApi.SetExpired(0);
						}
					}
					else
					{
						//永久版
						int res = SevLockApi.SetExpired(0);
					}
				}

				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
				return false;
			}
		}

		private static string strStudent = "";
		private static string strDemo = "";
		private static string strFalse = "";
		private static string strVersion = "";
		private static string CompanyLicenseNumber = "";

		/// <summary>
		/// Builds the key fragments once; the non-empty strHot guard makes later calls return at
		/// once, so FindHottKey's appended suffix survives.
		/// </summary>
		private static void DigInOutConfigValue()
		{
			if (strHot != "") { return; }

			strHot = "";
			strHot += "110" + "9" + "8" + "6" + "2" + "-";

			strStudent = "";
			strStudent += "0" + "0" + "4" + "-";

			strDemo = "";
			strDemo += "-" + "4" + "1" + "9";

			CompanyLicenseNumber = "";
			CompanyLicenseNumber += "1" + "9" + "0" + "9";

			strFalse = "";
			strFalse += "F" + "e" + "a" + "t" + "u" + "r" + "e";

			strVersion = "";
			strVersion += "V" + "e" + "r" + "s" + "i" + "o" + "n";

			strVersion += "6" + "0";
		}

		public static bool IsHott
		{ get { return chs != null; } }

		public static string StrHot
		{
			get { DigInOutConfigValue(); return strHot; }
		}

		public static string KeyStudent
		{
			get { DigInOutConfigValue(); return strStudent; }
		}

		public static string KeyDemo
		{
			get { DigInOutConfigValue(); return strDemo; }
		}

		public static string KeyTrue
		{
			get { DigInOutConfigValue(); return strFalse; }
		}

		public static string KeyVersion
		{
			get { DigInOutConfigValue(); return strVersion; }
		}

		public static string KeyAppID
		{
			get { DigInOutConfigValue(); return Skey1; }
		}

		public static bool IsDongleExist
		{
			get
			{
				// True only when SevLockApi finds a key and WithLicenceVW is false.
				return SevLockApi.FindRegKey() && !SevLockApi.WithLicenceVW;
			}
		}

		// LicenceVW固有エラーコード
		public static int SpecialVWLicenceErrorCode
		{
			get { return SevLockApi.GetOSLoginTestValue(); }
		}

		// このメソッドのPrivate化阻止!
		public static int InitSevlock(string appID)
		{
			try
			{
				int lastErrorCode = (int)0;

				// Probes run in order 1, 2, 4, and number 3 has no branch. Probe 1 succeeds when
				// the app list number is 0 and HMInitalize passes. Probe 2 returns 1 at once when
				// FindHottKey succeeds, which skips the dialog, InitEmpty and StartUp. Probe 4
				// succeeds when the login test value is 0.
				for (int loopCounter = 1; loopCounter <= 4; loopCounter++)
				{
					if (mconConType > -1)
					{
						if (mconConType != loopCounter) { continue; }
					}

					if (loopCounter == 1)
					{
						// The lookup is repeated only when the number is still unknown or
						// SevLockApi.AM is null.
						if (miAppListNumber < 0 || SevLockApi.AM == null)
						{
							SevLockApi.GetSLKeyUsedAppNumberExHot(appID, ref miAppListNumber);
						}
						if (miAppListNumber == 0)
						{
							if (SevLockApi.HMInitalize())
							{
								mconConType = loopCounter;
								break;
							}
						}
					}
					if (loopCounter == 2)
					{
						if (FindHottKey(appID))
						{
							mconConType = loopCounter;
							return (int)1;
						}
					}
					if (loopCounter == 4)
					{
						lastErrorCode = SevLockApi.GetOSLoginTestValue();
						if (lastErrorCode == 0) { mconConType = loopCounter; break; }
					}
				}

				// Only probe 4 sets lastErrorCode, and codes 0, 4 and 6 stay silent; a code of 3
				// would show the error message with "3" appended, once per process.
				if (!mbEraseMessage && lastErrorCode != 0 && lastErrorCode != 4 && lastErrorCode != 6)
				{
					string strTitle = ResourceHelper.GetString("SevlockHelper.Message.ProtectionKey");
					DialogResult Result = MessageBox.Show(ResourceHelper.GetString("SevlockHelper.Message.KeyErrorCode") + lastErrorCode.ToString(),
						strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
					mbEraseMessage = true;
				}

				// InitEmpty runs before StartUp, whose result becomes the return value; any
				// exception returns 0 instead.
				int rt = InitEmpty();

				if (CreateBackDoor()) return 1;
				return SevLockApi.StartUp(appID);
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
				return 0;
			}
		}

		/// <summary>
		/// Disposes SevLockApi.AM when present.
		/// </summary>
		public static void Close()
		{
			if (SevLockApi.AM != null) { SevLockApi.AM.Dispose(); }
		}

		public static int CheckUnderLic(string name)
		{
			if (chs != null)
			{
				// On the HH path, a stored code of 29 (from LiCHK 247) is returned without asking
				// SevLockApi.
				if (UserOtherInfoL == 29) { return (int)UserOtherInfoL; }
			}
			return SevLockApi.CheckUnderLic(name);
		}

		private static bool FindHottKey(string L)
		{
			DigInOutConfigValue();
			// The encrypted file path is chosen by pointer size, so a 64-bit process (IntPtr.Size
			// 8) uses the 64-bit signature.
			string HOTTPATH = (IntPtr.Size == 8) ? CryptoHelper.DecryptString(SevLockApi.h_FILE64SIG) : CryptoHelper.DecryptString(SevLockApi.s_FILESIG);

			string dumbest = "";
			dumbest += "P" + "r" + "o" + "t" + "o" + "c" + "o" + "l";
			// First branch: when L equals the built word, ignoring case, it only checks that the
			// file exists and creates chs; any exception there returns false.
			if (String.Compare(L, dumbest, true) == 0)
			{
				try
				{
					if (!File.Exists(HOTTPATH))
					{
						return false;
					}

					FileVersionInfo hik = FileVersionInfo.GetVersionInfo(Path.Combine(Application.StartupPath,
						HOTTPATH));
					if (chs == null)
					{
						chs = HH.GetCalcCheckMessageFlag();
					}
				}
				catch
				{
					return false;
				}
				return true;
			}
			// Second branch: L must contain strHot and the file must exist. The text is then
			// parsed for flags, a model number, a part string and a version.
			if (L.IndexOf(strHot) >= 0 && File.Exists(HOTTPATH))
			{
				try
				{
					if (!File.Exists(HOTTPATH))
					{
						int errorNumber = 1001;
						string C = ResourceHelper.GetString("SevlockHelper.Message.ProtectionError") + errorNumber.ToString();
						string B = ResourceHelper.GetString("SevlockHelper.Message.KeyNotFound");
						DialogResult result = MessageBox.Show(C, B, MessageBoxButtons.OK,
							MessageBoxIcon.Warning);

						return false;
					}

					// Uppercasing makes the marker searches case-insensitive; the student and demo
					// flags are true when their fragment is followed by the strFalse fragment.
					string tmp = L.ToUpper();
					bool bStudent = tmp.IndexOf(strStudent + strFalse) >= 0;
					bool bDemo = (tmp.IndexOf(strDemo + strFalse) >= 0);

					HH.bDemo = bDemo;

					// Lengthens the marker, so the model number is the text after the longer
					// marker, up to the first carriage return. Non-numeric text makes
					// Convert.ToInt32 throw, which returns false.
					strHot = strHot + "3" + "4" + "9" + "-";

					int index = tmp.IndexOf(strHot) + strHot.Length;
					string HottLine = tmp.Remove(0, index);
					index = HottLine.IndexOf("\r");
					// When there is no carriage return, or it sits at position 0, the whole
					// remainder is kept.
					if (index > 0)
					{
						HottLine = HottLine.Substring(0, index);
					}

					int HottNumber = Convert.ToInt32(HottLine);

					index = tmp.IndexOf(Skey1) + Skey1.Length + 1;
					string ANKENBUHIN = tmp.Remove(0, index);
					index = ANKENBUHIN.IndexOf("\r");
					if (index > 0)
					{
						ANKENBUHIN = ANKENBUHIN.Substring(0, index);
					}

					// The value starts one character past the marker, skipping a separator, and
					// runs to the end of the line.
					index = tmp.IndexOf(strVersion) + strVersion.Length + 1;
					string ANKENVER = tmp.Remove(0, index);
					index = ANKENVER.IndexOf("\r");
					if (index > 0)
					{
						ANKENVER = ANKENVER.Substring(0, index);
					}

					if (!mbGetOfficePN)
					{
						chs.SetLineAndVersion(bStudent, bDemo, ANKENVER);
						mbGetOfficePN = true;
					}

					chs.HotModel(HottNumber, ANKENBUHIN);

					// Model 247 also registers model 270 with an empty part string.
					if (HottNumber == (int)247)
					{
						chs.HotModel(270, "");
					}
				}
				catch
				{
					return false;
				}
				return true;
			}
			return mbGetOfficePN;
		}

		/// <summary>
		/// When CreateBackDoor holds, returns -1. On the HH path it returns 99 when MasCHK passes,
		/// chs.TrialDays for a ChsUser, else -1. Otherwise it returns the SL_INFO days left, or -1
		/// when init fails or no info is returned.
		/// </summary>
		public static int TrialDaysLeft(string appID)
		{
			if (CreateBackDoor()) { return -1; }

			if (chs != null)
			{
				if (chs.MasCHK(appID)) { return (int)99; }
				if (chs.ChsUser) { return chs.TrialDays; }
				return (int)-1;
			}
			int initRes = InitSevlock(appID);

			if (initRes < 0) { return -1; }
			SevLockApi.SL_INFO slpInfo = SevLockApi.GetUserInfo(initRes);
			if (slpInfo == null) return -1;
			return slpInfo.GetTrialPeriodLeft();
		}

		public static int WithDate(string appID)
		{
			if (CreateBackDoor()) { return -1; }

			int initRes = InitSevlock(appID);
			if (initRes < 0) { return -1; }
			SevLockApi.SL_INFO slpInfo = SevLockApi.GetUserInfo(initRes);
			if (slpInfo == null) return -1;
			// Returns 1 for a dated license, 0 for a permanent one and -1 on failure.
			if (slpInfo.bWithDate == true) return 1; else return 0;
		}

		public static int DemoUserDayUsed
		{
			get
			{
				try
				{
					CreateBackDoor();

					return -1;
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return -1;
				}
			}
		}

		public static int IsStudent
		{
			get
			{
				try
				{
					if (CreateBackDoor())
					{
						return -1;
					}
					return SevLockApi.bStudent;
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return -1;
				}
			}
		}

		public static string FixOfficeLine
		{
			get
			{
				// The IIE text is returned only when the II flag is set.
				if (SevLockApi.SLKeyInfo.II)
				{
					return SevLockApi.SLKeyInfo.IIE;
				}
				return string.Empty;
			}
		}
		public static string LicenseSeller
		{
			get
			{
				try
				{
					if (CreateBackDoor()) return "";
					if (chs != null) { return CompanyLicenseNumber; }

					return "";
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return string.Empty;
				}
			}
		}

		public static string UserBatiLizenzNumber
		{
			get
			{
				try
				{
					if (CreateBackDoor()) return "9999";
					return "";
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return string.Empty;
				}
			}
		}

		public static bool CheckNumber(string baseNumber, bool showMessage)
		{
			if (CreateBackDoor()) { return true; }

			// CompareString fails when either side is null or empty, so the result is false
			// whenever UserBatiLizenzNumber yields no text.
			bool bOK = CompareString(baseNumber, UserBatiLizenzNumber);
			if (showMessage)
			{
				if (!bOK)
				{
					string strMessage = ResourceHelper.GetString("SevlockHelper.CheckNumber.Invalid.1");
					string strMessage2 = ResourceHelper.GetString("SevlockHelper.CheckNumber.Invalid.2");
					// The warning lists the expected number between two resource lines, separated
					// by carriage returns.
					string strResult = strMessage + "\r" + UserBatiLizenzNumber + "\r" + strMessage2;
					string strTitle = ResourceHelper.GetString("SevlockHelper.CheckNumber.Title"); ;
					DialogResult Result = MessageBox.Show(strResult, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
			}
			return bOK;
		}

		public static string UserCompany
		{
			get
			{
				try
				{
					// Returns mstrUserCompany, which can be null here, unlike the empty strings of
					// the other branches.
					if (CreateBackDoor()) { return mstrUserCompany; }
					if (SevLockApi.SLKeyInfo.KN != null)
					{
						if (SevLockApi.SLKeyInfo.KN.Length > 0)
						{
							return SevLockApi.SLKeyInfo.KN.TrimEnd().TrimStart();
						}
					}
					return "";
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return string.Empty;
				}
			}
		}
		public static long UserOtherInfoL
		{
			get
			{
				try
				{
					if (CreateBackDoor())
					{
						return 9999999;
					}

					return orExpInfoL;
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return 0;
				}
			}
		}
		public static string UserOtherInfo
		{
			get
			{
				try
				{
					CreateBackDoor();

					string strOtherInfo = "3";
					return strOtherInfo;
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return string.Empty;
				}
			}
		}
		public static string UserLicenseKey
		{
			get
			{
				try
				{
					if (CreateBackDoor()) return "9999";
					if (SevLockApi.SLKeyInfo.LK != null)
					{
						if (SevLockApi.SLKeyInfo.LK.Length > 0)
						{
							return SevLockApi.SLKeyInfo.LK.TrimEnd().TrimStart();
						}
					}
					return "";
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
					return string.Empty;
				}
			}
		}

		public static bool IsLicensed(string appID, int trialPeriod, string licNum)
		{
			try
			{
				if (CreateBackDoor()) { return true; }

				// InitializeAccess runs only for its side effects; the answer comes from
				// SevLockApi.IsRegistered returning 1, and any exception gives false.
				bool bOK = SevLockHelper.InitializeAccess(appID, trialPeriod);

				if (SevLockApi.IsRegistered() == 1)
				{
					return true;
				}
				return false;
			}
			catch
			{
				return false;
			}
		}

		private static int InitEmpty()
		{
			try
			{
				if (CreateBackDoor())
				{
					return 1;
				}

				return SevLockApi.Init("", "", "");
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.ExceptionCaught);
				return 0;
			}
		}

		/// <summary>
		/// Most entry points call this first and, when it is true, return fixed values such as
		/// true, -1, "9999" or 9999999 without touching SevLockApi.
		/// </summary>
		internal static bool CreateBackDoor()
		{
			if (miBackDoorValue == miBackDoorKey)
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Null or empty input on either side gives false; otherwise String.Compare does a
		/// case-sensitive comparison using the current culture.
		/// </summary>
		private static bool CompareString(string String1, string String2)
		{
			if (String.IsNullOrEmpty(String1)) { return false; }
			if (String.IsNullOrEmpty(String2)) { return false; }
			return (String.Compare(String1, String2) == 0);
		}
		#endregion パブリック プロパティ
	}
}
