using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// Filled by the engine and handed to the notification callback as lParam; an external function to evaluate; the handler writes the new value or the error back.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct LlExtFct
	{
		public int nSize;
		[MarshalAs(UnmanagedType.LPStr)]
		public string pszContents;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bEvaluate;
		[MarshalAs(UnmanagedType.LPStr)]
		public string szNewValue;
		[MarshalAs(UnmanagedType.Bool)]
		public bool bError;
		[MarshalAs(UnmanagedType.LPStr)]
		public string szError;
	}
}
