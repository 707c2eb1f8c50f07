using System;
using System.Runtime.InteropServices;

using Torvolio.PrilaZo.Win32;

namespace Torvolio.CyVisu.Windows
{
	/// <summary>
	/// The WGL entry points of opengl32.dll that bind OpenGL rendering contexts to a device context.
	/// Where the system has no opengl32 (no WGL), no context can be made: CreateContext answers
	/// IntPtr.Zero and the others false, as WGL does on failure.
	/// </summary>
	public static class Wgl
	{
		public static IntPtr CreateContext(IntPtr hdc)
		{
			try
			{
				return wglCreateContext(hdc);
			}
			catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
			{
				return IntPtr.Zero;
			}
		}

		public static bool MakeCurrent(IntPtr hdc, IntPtr hglrc)
		{
			try
			{
				return wglMakeCurrent(hdc, hglrc);
			}
			catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
			{
				return false;
			}
		}

		public static bool DeleteContext(IntPtr hglrc)
		{
			try
			{
				return wglDeleteContext(hglrc);
			}
			catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
			{
				return false;
			}
		}

		/// <summary>
		/// Builds one display list per glyph from first to first + count - 1, starting at listBase, and
		/// fills glyphMetrics with the glyph sizes.
		/// </summary>
		public static bool UseFontOutlinesW(IntPtr hdc, int first, int count, int listBase, float deviation,
			float extrusion, int format, Gdi32Api.GLYPHMETRICSFLOAT[] glyphMetrics)
		{
			try
			{
				return wglUseFontOutlinesW(hdc, first, count, listBase, deviation, extrusion, format, glyphMetrics);
			}
			catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
			{
				return false;
			}
		}

		[DllImport("opengl32.dll", SetLastError = true)]
		private static extern IntPtr wglCreateContext(IntPtr hdc);

		[DllImport("opengl32.dll", SetLastError = true)]
		private static extern bool wglMakeCurrent(IntPtr hdc, IntPtr hglrc);

		[DllImport("opengl32.dll", SetLastError = true)]
		private static extern bool wglDeleteContext(IntPtr hglrc);

		[DllImport("opengl32.dll", SetLastError = true)]
		private static extern bool wglUseFontOutlinesW(IntPtr hdc, int first, int count, int listBase, float deviation,
			float extrusion, int format, [Out] Gdi32Api.GLYPHMETRICSFLOAT[] glyphMetrics);
	}
}
