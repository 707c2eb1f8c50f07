/*
 * Builds a Graphics over a device context and scales it by a DPI ratio. For devices of type 12 the
 * ratio is 100 over the device DPI, and for other devices it is screen DPI over device DPI. A clip
 * rectangle can be given, and it is widened by two units on each side. The one-argument overload
 * passes no reference DC and no clip.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Security;

namespace evrilix.ListLabel14
{
	internal class GDIPlusHelper
	{
		/// <summary>
		/// The private constructor stops outside code from creating instances, so only the static
		/// helpers are used.
		/// </summary>
		private GDIPlusHelper()
		{
		}

		/// <summary>
		/// Returns the type of a GDI object.
		/// </summary>
		[System.Security.SuppressUnmanagedCodeSecurity, DllImport("gdi32.DLL", EntryPoint = "GetObjectType")]
		private static extern int _GetObjectType(Int32 hDC);

		public static Graphics GetGraphicsFromhDC(IntPtr hDC)
		{
			return GetGraphicsFromhDC(hDC, IntPtr.Zero, Rectangle.Empty);
		}

		public static Graphics GetGraphicsFromhDC(IntPtr hDC, IntPtr refhDC, Rectangle clipRectangle)
		{
			Graphics c;
			// The reference DC is used only when it is non-zero.
			if(refhDC != IntPtr.Zero)
			{
				c = Graphics.FromHdc(hDC, refhDC);
			}
			else
			{
				c = Graphics.FromHdc(hDC);
			}

			// Handle zero gives the desktop window, which is read here only for the screen DPI.
			Graphics desktopGraphics = Graphics.FromHwnd(IntPtr.Zero);

			c.ResetTransform();

			// For example, with a 96 DPI screen and a 600 DPI device the non-12 factor is 0.16,
			// and for type 12 it is 1/6.
			if(_GetObjectType((Int32)hDC) == 12)
				c.ScaleTransform(100.0f / c.DpiX, 100.0f / c.DpiY);
			else
				c.ScaleTransform(desktopGraphics.DpiX / c.DpiX, desktopGraphics.DpiY / c.DpiY);
			// The caller owns the returned Graphics and must dispose it.
			desktopGraphics.Dispose();

			if(clipRectangle != Rectangle.Empty)
			{
				Rectangle inflatedClipRectangle = clipRectangle;
				// For example, a rectangle at 10,10 of size 100x50 becomes 8,8 of size 104x54, in
				// world units after the transform.
				inflatedClipRectangle.Inflate(2, 2);
				c.SetClip(inflatedClipRectangle);
			}
			return c;

		}
	}
}
