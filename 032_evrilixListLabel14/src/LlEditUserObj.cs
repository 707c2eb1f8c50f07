using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a user object whose parameters the user edits; the handler may replace the parameters.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlEditUserObj
	{
		public int nSize;
		[MarshalAs(UnmanagedType.LPStr)]
		public string pszName;
		public int hWnd;
		[MarshalAs(UnmanagedType.LPStr)]
		public string pszParameters;
	}
}
