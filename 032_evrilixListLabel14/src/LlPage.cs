using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a page being drawn.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlPage
	{
		public int nSize;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bPreDraw;
		public int hPaintDC;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bDesignerPreview;
	}
}
