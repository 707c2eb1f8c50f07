using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a user object to draw.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlDrawUserObj
	{
		public int nSize;
		[MarshalAs(UnmanagedType.LPStr)]
		public string pszName;
		[MarshalAs(UnmanagedType.LPStr)]
		public string pszContents;
		[MarshalAs(UnmanagedType.LPStr)]
		public string pszParameters;
		public int hPaintDC;
		public RECT rcPaint;
	}
}
