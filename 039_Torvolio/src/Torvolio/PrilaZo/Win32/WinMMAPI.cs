using System;
using System.Runtime.InteropServices;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Declarations of the winmm.dll functions the program uses.
	/// </summary>
	public sealed class WinMMAPI
	{
		private WinMMAPI()
		{
		}

		/// <summary>Milliseconds since the system started; wraps around after about 49.7 days.</summary>
		[DllImport("winmm.dll")]
		public static extern uint timeGetTime();
	}
}
