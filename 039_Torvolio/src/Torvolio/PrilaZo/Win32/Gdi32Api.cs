/*
 * Declares the gdi32.dll functions that the program calls through P/Invoke, together with the
 * structures and flag values they take. For OpenGL, a PIXELFORMATDESCRIPTOR is filled in and
 * passed to ChoosePixelFormat, the index it returns goes to SetPixelFormat, and SwapBuffers then
 * shows each finished frame. For text, a font handle from CreateFont or CreateFontIndirect is
 * selected into a device context before TextOut and freed with DeleteObject afterwards.
 * StretchDIBits copies a 32-bit pixel array, described by BITMAPINFO, onto a device context.
 */
using System;
using System.Runtime.InteropServices;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Declarations of the gdi32.dll functions, structures and constants the program uses.
	/// </summary>
	public sealed class Gdi32Api
	{
		/// <summary>
		/// The constructor is private, so the class cannot be instantiated and serves only as a
		/// holder for static members.
		/// </summary>
		private Gdi32Api()
		{
		}

		/// <summary>
		/// These are bit flags that are OR'd together into dwFlags; for example, a double-buffered
		/// OpenGL window uses 0x1 | 0x4 | 0x20 = 0x25.
		/// </summary>
		public const uint PFD_DOUBLEBUFFER = 0x00000001;
		public const uint PFD_DRAW_TO_WINDOW = 0x00000004;
		public const uint PFD_SUPPORT_OPENGL = 0x00000020;
		/// <summary>
		/// PFD_TYPE_RGBA goes into iPixelType and PFD_MAIN_PLANE into iLayerType, and each constant
		/// has the same type as its field.
		/// </summary>
		public const byte PFD_TYPE_RGBA = 0;
		public const sbyte PFD_MAIN_PLANE = 0;

		/// <summary>The pixel format of a device context.</summary>
		[StructLayout(LayoutKind.Sequential)]
		public struct PIXELFORMATDESCRIPTOR
		{
			/// <summary>
			/// Win32 expects nSize to hold the marshalled size of this structure and nVersion to be
			/// 1.
			/// </summary>
			public ushort nSize;
			public ushort nVersion;
			public uint dwFlags;
			public byte iPixelType;
			public byte cColorBits;
			public byte cRedBits;
			public byte cRedShift;
			public byte cGreenBits;
			public byte cGreenShift;
			public byte cBlueBits;
			public byte cBlueShift;
			public byte cAlphaBits;
			public byte cAlphaShift;
			public byte cAccumBits;
			public byte cAccumRedBits;
			public byte cAccumGreenBits;
			public byte cAccumBlueBits;
			public byte cAccumAlphaBits;
			public byte cDepthBits;
			public byte cStencilBits;
			public byte cAuxBuffers;
			public sbyte iLayerType;
			public byte bReserved;
			public uint dwLayerMask;
			public uint dwVisibleMask;
			public uint dwDamageMask;
		}

		/// <summary>A BITMAPINFO with its BITMAPINFOHEADER fields written out and one colour table entry.</summary>
		[StructLayout(LayoutKind.Sequential)]
		public struct BITMAPINFO
		{
			/// <summary>
			/// The fields from biSize to biClrImportant make up the 40-byte BITMAPINFOHEADER, so
			/// biSize holds 40 and not the size of the whole structure. A negative biHeight marks a
			/// top-down image.
			/// </summary>
			public int biSize;
			public int biWidth;
			public int biHeight;
			public short biPlanes;
			public short biBitCount;
			public int biCompression;
			public int biSizeImage;
			public int biXPelsPerMeter;
			public int biYPelsPerMeter;
			public int biClrUsed;
			public int biClrImportant;
			/// <summary>
			/// This is a single colour-table entry packed into an int, and an uncompressed 32-bit
			/// image does not read it.
			/// </summary>
			public int colors;
		}

		/// <summary>The size of an outline font glyph, as wglUseFontOutlines returns it.</summary>
		[StructLayout(LayoutKind.Sequential)]
		public struct GLYPHMETRICSFLOAT
		{
			public float gmfBlackBoxX;
			public float gmfBlackBoxY;
			public float gmfptGlyphOriginX;
			public float gmfptGlyphOriginY;
			public float gmfCellIncX;
			public float gmfCellIncY;
		}

		/// <summary>A logical font.</summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
		public struct LOGFONT
		{
			/// <summary>
			/// A negative lfHeight selects the font by character height, while a positive one
			/// selects it by cell height.
			/// </summary>
			public int lfHeight;
			public int lfWidth;
			public int lfEscapement;
			public int lfOrientation;
			public int lfWeight;
			public byte lfItalic;
			public byte lfUnderline;
			public byte lfStrikeOut;
			public byte lfCharSet;
			public byte lfOutPrecision;
			public byte lfClipPrecision;
			public byte lfQuality;
			public byte lfPitchAndFamily;
			/// <summary>
			/// The face name is marshalled inline as a fixed buffer of 32 characters including the
			/// terminator, so longer names are cut off.
			/// </summary>
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
			public string lfFaceName;
		}

		/// <summary>
		/// Returns the 1-based index of the closest matching format, or 0 on failure.
		/// </summary>
		[DllImport("gdi32.dll")]
		public static extern int ChoosePixelFormat(IntPtr hdc, ref PIXELFORMATDESCRIPTOR ppfd);

		[DllImport("gdi32.dll")]
		public static extern bool SetPixelFormat(IntPtr hdc, int iPixelFormat, ref PIXELFORMATDESCRIPTOR ppfd);

		/// <summary>
		/// This only has an effect when the pixel format was chosen with PFD_DOUBLEBUFFER.
		/// </summary>
		[DllImport("gdi32.dll")]
		public static extern bool SwapBuffers(IntPtr hdc);

		/// <summary>
		/// Returns a font handle that the caller owns and must free with DeleteObject, or
		/// IntPtr.Zero on failure.
		/// </summary>
		[DllImport("gdi32.dll", CharSet = CharSet.Auto)]
		public static extern IntPtr CreateFont(int nHeight, int nWidth, int nEscapement, int nOrientation, int fnWeight, bool fdwItalic, bool fdwUnderline, bool fdwStrikeOut, uint fdwCharSet, uint fdwOutputPrecision, uint fdwClipPrecision, uint fdwQuality, uint fdwPitchAndFamily, string lpszFace);

		[DllImport("gdi32.dll", CharSet = CharSet.Auto)]
		public static extern IntPtr CreateFontIndirect(ref LOGFONT lplf);

		/// <summary>
		/// Returns the object that was selected before; it should be selected back in before the
		/// font is deleted.
		/// </summary>
		[DllImport("gdi32.dll")]
		public static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);

		[DllImport("gdi32.dll")]
		public static extern bool DeleteObject(IntPtr hObject);

		/// <summary>
		/// The colour comes back as 0x00BBGGRR, and a point outside the clip region gives -1.
		/// </summary>
		[DllImport("gdi32.dll")]
		public static extern int GetPixel(IntPtr hdc, int nXPos, int nYPos);

		/// <summary>
		/// cbString counts characters, not bytes, when the Unicode form is used.
		/// </summary>
		[DllImport("gdi32.dll", CharSet = CharSet.Auto)]
		public static extern bool TextOut(IntPtr hdc, int nXStart, int nYStart, string lpString, int cbString);

		[DllImport("gdi32.dll")]
		public static extern int SetTextAlign(IntPtr hdc, int fMode);

		/// <summary>
		/// lpBits holds one int per pixel for a 32-bit image. The call returns the number of scan
		/// lines copied, or 0 on failure.
		/// </summary>
		[DllImport("gdi32.dll")]
		public static extern int StretchDIBits(IntPtr hdc, int xDest, int yDest, int nDestWidth, int nDestHeight, int xSrc, int ySrc, int nSrcWidth, int nSrcHeight, int[] lpBits, ref BITMAPINFO lpBitsInfo, uint iUsage, uint dwRop);
	}
}
