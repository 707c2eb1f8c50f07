using System;
using System.Runtime.InteropServices;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Declarations of the kernel32.dll functions and structures the program uses.
	/// </summary>
	public sealed class Kernel32Api
	{
		private Kernel32Api()
		{
		}

		/// <summary>The kinds of drive GetDriveType tells.</summary>
		public enum DriveType
		{
			Unknown = 0,
			NoRootDirectory = 1,
			Removable = 2,
			Fixed = 3,
			Remote = 4,
			CDRom = 5,
			Ramdisk = 6,
		}

		/// <summary>A critical section object (its layout on 64-bit Windows).</summary>
		[StructLayout(LayoutKind.Sequential)]
		public struct CRITICAL_SECTION
		{
			public IntPtr DebugInfo;
			public int LockCount;
			public int RecursionCount;
			public IntPtr OwningThread;
			public IntPtr LockSemaphore;
			public UIntPtr SpinCount;
		}

		[DllImport("kernel32.dll", CharSet = CharSet.Auto)]
		public static extern DriveType GetDriveType(string lpRootPathName);

		[DllImport("kernel32.dll")]
		public static extern void InitializeCriticalSection(ref CRITICAL_SECTION lpCriticalSection);

		[DllImport("kernel32.dll")]
		public static extern void EnterCriticalSection(ref CRITICAL_SECTION lpCriticalSection);

		[DllImport("kernel32.dll")]
		public static extern void LeaveCriticalSection(ref CRITICAL_SECTION lpCriticalSection);
	}
}
