using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; the state of a spooled print job.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlPrintJobInfo
	{
		public int nSize;
		public int hJob;
		[MarshalAs(UnmanagedType.LPStr)]
		public string sDeviceName;
		public int nJobID;
		public int nJobStatus;
	}
}
