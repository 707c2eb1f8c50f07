using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; a preview or export job the designer asks for.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlDesignerPrintJobInfo
	{
		public int nSize;
		public int UserParameter;
		[MarshalAs(UnmanagedType.LPStr)]
		public string ProjectFileName;
		[MarshalAs(UnmanagedType.LPStr)]
		public string OriginalProjectFileName;
		public int PageCount;
		public IntPtr ControlHandle;
		public IntPtr EventHandle;
		public int Function;
	}
}
