using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a table line to be drawn.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlTableLine
	{
		public int nSize;
		public int nType;
		public int hPaintDC;
		public RECT rcPaint;
		public int nPageLine;
		public int nLine;
		public int nLineDef;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bZebra;
	}
}
