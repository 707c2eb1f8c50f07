using System;
using System.Runtime.InteropServices;
 
namespace Torvolio.PrilaZo.Win64
{
	/// <summary>
	/// wrap ash_inet2_X64.dll
	/// </summary>
	public sealed class AshInet2Api64
	{
		#region constants
		/// <summary>
		/// api version
		/// </summary>
		public const int AINET_API_VERSION = 2;

		/// <summary>
		/// return value of the api
		/// </summary>
		public const int AINET_FALSE = 0;

		/// <summary>
		/// return value of the api
		/// </summary>
		public const int AINET_TRUE = 1;

		/// <summary>
		/// option
		/// </summary>
		public const int AINET_OP_USE_SETTINGS_DIALOG = 1;

		/// <summary>
		/// option
		/// </summary>
		public const int AINET_OP_NO_DARK_PARENT_WINDOW = 2;
		#endregion

		#region enumerations
		public enum AinetResult
		{
			Ok = 0,
			CloseApp,
			NothingToDo,
			Error,
			Aborted,
			InvalidConfiguration,
			NoLangPack,
			RestartApplication,
			True,
			False,
			Succeess
		};

		public enum AinetMenuID
		{
			Seperator = 0,
			SettingsServiceChannel,
			InetBuy,
			InetTellAFriend,
			InetMyPelmerel,
			TodaysOffers,
			Newsletter,
			PelmerelHomepage,
			PelmerelProducts,
			PelmerelSupport,
			PelmerelOnlineUpgrades,
			PelmerelOnlineUpdates,
			InetRegister,
			None
		};

		public enum AinetMenuType
		{
			Settings = 0,
			MyPelmerel,
			Help,
			Custom,
			DeferredCustom,
			ReportsAndLinks
		};
		#endregion
 
		#region registry keys
		public static nuint HKEY_LOCAL_MACHINE = new UIntPtr(0xFFFFFFFF80000002UL);
		public static nuint HKEY_CURRENT_USER = new UIntPtr(0xFFFFFFFF80000001UL);
		#endregion
		
		#region ash_inet2_x64.dll API
		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern int ainet_Init(int nVersion);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetOption(int nOption, int bActivate);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetBaseFolder([MarshalAs(UnmanagedType.LPWStr)]string sBaseFolder);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetProductID([MarshalAs(UnmanagedType.LPWStr)]string sProduct);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetProductVersion([MarshalAs(UnmanagedType.LPWStr)]string sVersion);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetProductName([MarshalAs(UnmanagedType.LPWStr)]string sName);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetProductLang([MarshalAs(UnmanagedType.LPWStr)]string sLang);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern AshInet2Api64.AinetResult ainet_StartAllChecks(IntPtr hParentWnd);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetRegistryKey(nuint hBaseKey, [MarshalAs(UnmanagedType.LPWStr)]string sKey);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetUserRegistryKey(nuint hBaseKey, [MarshalAs(UnmanagedType.LPWStr)]string sKey);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern Boolean ainet_OpenWebTargetInBrowser([MarshalAs(UnmanagedType.LPWStr)]string target);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_Shutdown(IntPtr hParentWnd);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_Destroy();

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern int ainet_GetMenuItemsCount(AshInet2Api64.AinetMenuType menu);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern AshInet2Api64.AinetMenuID ainet_GetMenuItemsID(AshInet2Api64.AinetMenuType menu, int nIndex);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern IntPtr ainet_GetMenuItemsText(AshInet2Api64.AinetMenuType menu, int nIndex);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern IntPtr ainet_GetMenuItemsImage(AshInet2Api64.AinetMenuType menu, int nIndex);
 
		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern AshInet2Api64.AinetResult ainet_ProcessMenuItem(IntPtr hParentWnd, int nID);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern IntPtr ainet_GetProductDisplayVersion([MarshalAs(UnmanagedType.LPWStr)]string sVersion);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_FreeString(IntPtr sBuffer);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_FreeWideString(IntPtr sBuffer);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern int ainet_InitRegistrationManager([MarshalAs(UnmanagedType.LPWStr)]string sSecret, [MarshalAs(UnmanagedType.LPWStr)]string sKeyVersion, [MarshalAs(UnmanagedType.LPWStr)]string sKeyID, [MarshalAs(UnmanagedType.LPWStr)]string sVal1, [MarshalAs(UnmanagedType.LPWStr)]string sVal2, [MarshalAs(UnmanagedType.LPWStr)]string sVal3);

		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetRegisterRegistryKey(nuint hBaseKey, [MarshalAs(UnmanagedType.LPWStr)]string sKey);
		
		[DllImport("ash_inet2_X64.dll", ExactSpelling = true)]
		public static extern void ainet_SetSystemRegistryKey(nuint hBaseKey, [MarshalAs(UnmanagedType.LPWStr)]string sKey);

		#endregion

		/// <summary>
		/// private constructor, no instances
		/// </summary>
		private AshInet2Api64()
		{
		}

		#region static api

		/// <summary>
		/// helper for initializing
		/// we don't want a simple .h converter here
		/// we want to wrap things more directly to have a
		/// nice and easy to adopt api
		/// </summary>
		/// <param name="handle">The handle of the calling form.</param>
		/// <returns>If all checks end up fine.</returns>
		public static Boolean Initialize(IntPtr handle)
		{
			// create a easy ASHInet version string for efficient internet maintainance
			string sProductVersion = System.Windows.Forms.Application.ProductVersion;

			// out with the _last_ point (build number ...)
			while (sProductVersion[sProductVersion.Length - 1] != '.')
			{
				sProductVersion = sProductVersion.Remove(sProductVersion.Length - 1, 1);
			}
			// and now also with the last dot
			sProductVersion = sProductVersion.Remove(sProductVersion.Length - 1);

			return Initialize(
				 "0967"
				,"9.0.0"
				,"Pelmerel Home Design 9"
				,"REGISTRATION_SECRET_PLACEHOLDER"
				,"A"
				,"HOM9"
				,"HOM9Control"
				,"HOM9ControllService"
				,"HOM9Service"
				,handle
			);
		}

		/// <summary>
		/// initialize
		/// </summary>
		/// <param name="productId">id of the product</param>
		/// <param name="productVersion">version string of the product</param>
		/// <param name="productName">name of the product</param>
		/// <param name="secret">a secret random string that is always the same</param>
		/// <param name="versionShort">a one-character version string for the registration manager to decode registration keys</param>
		/// <param name="shortName">a 3- or 4-character product name for key decoding</param>
		/// <param name="random1">a random string to be inserted while decoding registration keys</param>
		/// <param name="random2">a random string to be inserted while decoding registration keys</param>
		/// <param name="random3">a random string to be inserted while decoding registration keys</param>
		/// <param name="handle">The handle of the calling form. Provide a handle _always_!</param>
		/// <returns>If all checks end up fine.</returns>
		public static Boolean Initialize(
			 string productId
			,string productVersion
			,string productName
			,string secret
			,string versionShort
			,string shortName
			,string random1
			,string random2
			,string random3
			,IntPtr handle
		)
		{
			// init
			ainet_Init(AINET_API_VERSION);

			// settings
			ainet_SetBaseFolder(System.Windows.Forms.Application.StartupPath);
			ainet_SetProductID(productId);
			ainet_SetProductVersion(productVersion);
			ainet_SetProductName(productName);
			ainet_SetProductLang(System.Windows.Forms.Application.CurrentCulture.Name);

			// global settings for the internet part
			string sRegistryFolder = "Pelmerel\\" + "Pelmerel Home Design 9";

			// set the registry location
			ainet_SetRegistryKey(Win64.AshInet2Api64.HKEY_LOCAL_MACHINE, "Software\\" + sRegistryFolder + "\\ash_inet");
			ainet_SetUserRegistryKey(Win64.AshInet2Api64.HKEY_CURRENT_USER, "Software\\" + sRegistryFolder + "\\ash_inet");
            ainet_SetOption(Win64.AshInet2Api64.AINET_OP_USE_SETTINGS_DIALOG | Win64.AshInet2Api64.AINET_OP_NO_DARK_PARENT_WINDOW, Win64.AshInet2Api64.AINET_TRUE);

			// ash inet 2 connected unused entirely the registration/authentication manager
			// but added new features in this area for the authentication manager of ash unified launcher
			// therefore we must set paths for the feature to work
			ainet_SetRegisterRegistryKey(Win64.AshInet2Api64.HKEY_CURRENT_USER, @"Software\Microsoft");
			ainet_SetSystemRegistryKey(Win64.AshInet2Api64.HKEY_CURRENT_USER, "Software\\" + sRegistryFolder + "\\ash_inet");

			// register
			ainet_InitRegistrationManager(
				 secret
				,versionShort
				,shortName
				,random1
				,random2
				,random3
			);

			// main selftest
			AshInet2Api64.AinetResult ar = ainet_StartAllChecks(handle);
			if (ar == AshInet2Api64.AinetResult.CloseApp)
			{
				System.Windows.Forms.Application.Exit();
				return false;
			}
			else if (ar == AshInet2Api64.AinetResult.RestartApplication)
			{
				System.Windows.Forms.Application.Restart();
				return false;
			}
			
			return true;
		}

		#endregion
	}
}
