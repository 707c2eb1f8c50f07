using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; the progress of a long task.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlMeterInfo
	{
		public int nSize;
		public int hWnd;
		public int nJob;
		public int nTotal;
		public int nCurrent;
	}
}
