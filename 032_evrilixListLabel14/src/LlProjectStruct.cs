using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; the whole project being drawn.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlProjectStruct
	{
		public int nSize;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bPreDraw;
		public int hPaintDC;
		public RECT rcPaint;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bDesignerPreview;
	}
}
