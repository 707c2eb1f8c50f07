using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a project object being drawn.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlObject
	{
		public int nSize;
		public int nType;
		[MarshalAs(UnmanagedType.LPStr)]
		public string pszName;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bPreDraw;
		public int hPaintDC;
		public RECT rcPaint;
	}
}
