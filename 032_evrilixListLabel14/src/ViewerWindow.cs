/*
 * Records the calling thread's active window when the object is created and exposes that handle
 * through IWin32Window.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Windows.Forms;

namespace evrilix.ListLabel14
{
	public class ViewerWindow : IWin32Window
	{
		private IntPtr _Handle;

		[System.Security.SuppressUnmanagedCodeSecurity] 
		[DllImport("user32",ExactSpelling=true,CharSet=CharSet.Auto)]
		private static extern int GetActiveWindow();

		internal ViewerWindow()
		{
			// The handle is read once and later activation is not tracked. It is zero if no window
			// is active.
			_Handle =  (IntPtr)GetActiveWindow();;
		}
		
		public IntPtr Handle
		{
			get
			{
				return _Handle;
			}
		}

	}
	
}
