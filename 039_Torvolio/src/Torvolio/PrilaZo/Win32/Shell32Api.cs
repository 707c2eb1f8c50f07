using System;
using System.Runtime.InteropServices;
using System.Text;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Declarations of the shell32.dll functions, structures and constants the program uses.
	/// </summary>
	public sealed class Shell32Api
	{
		private Shell32Api()
		{
		}

		/// <summary>
		/// The special folders of the shell namespace (the shell's ShellSpecialFolderConstants,
		/// i.e. their CSIDL numbers).
		/// </summary>
		public enum ShellSpecialFolderType
		{
			Desktop = 0x00,
			Personal = 0x05,
			// the same folder: 053_Torvolio/src/Torvolio/PlugIns/Converter/ObjectConvertPage.cs starts its file dialog in
			// Documents where its twin 041_Torvolio/src/Brivelin/PlugIns/Converter/ObjectConvertPage.cs starts it in Personal
			Documents = Personal,
			// 039_Torvolio/src/Torvolio/PrilaZo/IO/FileSystemFolder.cs gives MyDocuments the path of SpecialFolder.Personal
			MyDocuments = Personal,
			Favorites = 0x06,
			Recent = 0x08,
			Drives = 0x11,
			// 063_Torvolio/src/Torvolio/CyGUI/CyFileDialog.cs: ListBarMyComputer_Click opens Drives
			MyComputer = Drives,
			MyNetworkPlaces = 0x12,
			Fonts = 0x14,
			Templates = 0x15,
			History = 0x22,
			MyPictures = 0x27,
			UserProfile = 0x28,
		}

		/// <summary>Folder ids of SHGetFolderPath.</summary>
		public enum CSIDL
		{
			CSIDL_DESKTOP = 0x0000,
			CSIDL_PERSONAL = 0x0005,
			CSIDL_APPDATA = 0x001a,
			CSIDL_LOCAL_APPDATA = 0x001c,
			CSIDL_COMMON_APPDATA = 0x0023,
			CSIDL_COMMON_DOCUMENTS = 0x002e,
		}

		/// <summary>File information returned by SHGetFileInfo.</summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
		public struct SHFILEINFO
		{
			public IntPtr hIcon;
			public int iIcon;
			public uint dwAttributes;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
			public string szDisplayName;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
			public string szTypeName;
		}

		[DllImport("shell32.dll", CharSet = CharSet.Auto)]
		public static extern IntPtr SHGetFileInfo(string pszPath, int dwFileAttributes, ref SHFILEINFO psfi, int cbFileInfo, int uFlags);

		[DllImport("shell32.dll", CharSet = CharSet.Auto)]
		public static extern int SHGetFolderPath(IntPtr hwndOwner, CSIDL nFolder, IntPtr hToken, uint dwFlags, StringBuilder pszPath);

		[DllImport("shell32.dll", CharSet = CharSet.Auto)]
		public static extern int ExtractIconEx(string lpszFile, int nIconIndex, IntPtr[] phiconLarge, IntPtr[] phiconSmall, int nIcons);
	}
}
