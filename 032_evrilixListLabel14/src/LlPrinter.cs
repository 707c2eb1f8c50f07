using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a printer device context, for the DC property and host printer notifications.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlPrinter
	{
		public int nSize;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bFirst;
		public int nCmd;
		public int hWnd;
		public int hDC;
		public short nOrientation;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bPhysPage;
		public int nUniqueNumber;
		public int nUniqueNumberCompare;
		public int nPaperFormat;
		public int xPaperSize;
		public int yPaperSize;
	}
}
