using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a table cell to be drawn.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlTableField
	{
		public int nSize;
		public int nType;
		public int hPaintDC;
		public RECT rcPaint;
		public int nLineDef;
		public int nIndex;
		public RECT rcSpacing;
	}
}
