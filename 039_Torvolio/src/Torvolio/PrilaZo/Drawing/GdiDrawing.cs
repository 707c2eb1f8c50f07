/*
 * Wraps the device context of a GDI+ Graphics so lines, rectangles, ellipses and arcs can be drawn
 * with raw gdi32 calls. Each constructor takes the HDC from the Graphics, creates a solid pen,
 * sets raster mode 13 and selects the pen, saving the previous mode and object. Every drawing
 * method draws on that HDC with the selected pen. Dispose puts back the saved mode and object,
 * deletes the pen and returns the HDC, so an instance must be disposed before the Graphics is
 * drawn on again.
 */
using System;
using System.Drawing;
using System.Security;
using System.Runtime.InteropServices;

namespace Torvolio.PrilaZo.Drawing
{
	/// <summary>
	/// This class draws lines and shapes directly on the device context
	/// of a Graphics object using GDI.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	public sealed class GdiDrawing : IDisposable
	{

        #region GDI win32 API definitions
		[DllImport("gdi32.dll")]
		private static extern int SetROP2(IntPtr hdc, int fnDrawMode);
		private enum PenStyles
		{
			PS_SOLID = 0,
			PS_DASH = 1,
			PS_DOT = 2,
			PS_DASHDOT = 3,
			PS_DASHDOTDOT = 4
		}

		[DllImport("gdi32.dll")]
		private static extern IntPtr CreatePen(PenStyles fnPenStyle, int nWidth, int crColor); 
		[DllImport("gdi32.dll")]
		private static extern bool DeleteObject(IntPtr hObject);
		[DllImport("gdi32.dll")]
		private static extern IntPtr SelectObject(IntPtr hdc, IntPtr hObject);
		[DllImport("gdi32.dll")]
		private static extern void Rectangle(IntPtr hdc, int nLeftRect, int nTopRect, int nRightRect, int nBottomRect);
		[DllImport("gdi32.dll")]
		private static extern void Ellipse(IntPtr hdc, int nLeftRect, int nTopRect, int nRightRect, int nBottomRect);
		[DllImport("gdi32.dll")]
		private static extern void Arc(IntPtr hdc, int nLeftRect, int nTopRect, int nRightRect, int nBottomRect, int nXRadStart,
			int nYRadStart, int nXRadEnd, int nYRadEnd);
		[DllImport("gdi32.dll")]
		private static extern IntPtr GetStockObject(int fnObject);
		[DllImport("gdi32.dll")]
		private static extern bool MoveToEx(IntPtr hdc, int X, int Y, IntPtr lpPoint);
		[DllImport("gdi32.dll")]
		private static extern bool LineTo(IntPtr hdc, int X, int Y);

		/// <summary>
		/// Packs the components as a COLORREF with red in the low byte: RGB(255, 0, 0) is 0x0000FF
		/// and RGB(0, 0, 255) is 0xFF0000, the form CreatePen takes through penColorRGB.
		/// </summary>
		public static int RGB(int R, int G, int B)
		{
			return(R | (G << 8) | (B << 16));
		}
		#endregion

		#region internal data
		private Graphics	m_graphics;
		private IntPtr		m_dc = IntPtr.Zero;
		private IntPtr		m_hPen = IntPtr.Zero;
		private IntPtr		m_oldObject = IntPtr.Zero;
		private bool		m_isDisposed = false;
		private int			m_oldROP2 = 0;
		#endregion

		#region constructor / destructor
		/// <summary>
		/// ROP Mode COPYPEN, solid black pen
		/// </summary>
		/// <param name="graphics"></param>
		public GdiDrawing(Graphics graphics)
		{
			if(graphics == null)
			{
				throw new ArgumentNullException();
			}
			m_graphics = graphics;
			m_dc = graphics.GetHdc();
			// Width 1 and color 0 give a one-pixel black pen.
			m_hPen = CreatePen(PenStyles.PS_SOLID, 1, 0);
			// SetROP2 returns the previous mode, which Dispose puts back.
			m_oldROP2 = SetROP2(m_dc, 13);
			m_oldObject = SelectObject(m_dc, m_hPen);
		}

		/// <summary>
		/// ROP Mode COPYPEN
		/// </summary>
		/// <param name="graphics"></param>
		/// <param name="penWidth"></param>
		/// <param name="penColorRGB"></param>
		public GdiDrawing(Graphics graphics, int penWidth, int penColorRGB)
		{
			if(graphics == null)
			{
				throw new ArgumentNullException();
			}
			m_graphics = graphics;
			m_dc = graphics.GetHdc();
			m_hPen = CreatePen(PenStyles.PS_SOLID, penWidth, penColorRGB);
			m_oldROP2 = SetROP2(m_dc, 13);
			m_oldObject = SelectObject(m_dc, m_hPen);
		}

		~GdiDrawing()
		{
			Dispose(false);
		}

		private void Dispose(bool disposing)
		{
			if (!m_isDisposed)
			{
				SetROP2(m_dc, m_oldROP2);
				// The old object is selected back first so the pen is no longer in the DC when it
				// is deleted.
				SelectObject(m_dc, m_oldObject);
				DeleteObject(m_hPen);
				// release the device context
				if (disposing)
				{
					// The Graphics is a managed object that may already be finalized when this
					// runs from the finalizer, so the HDC is released only on an explicit Dispose.
					m_graphics.ReleaseHdc(m_dc);
				}
				m_dc = IntPtr.Zero;
				m_hPen = IntPtr.Zero;
				m_oldObject = IntPtr.Zero;
				m_oldROP2 = 0;
			}
			// Set outside the check, so any later call does nothing.
			m_isDisposed = true;
		}

		/// <summary>
		/// Release allocated windows DC for this GDI drawing class.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion

		#region public functions
		public void DrawLine(Point startPoint, Point endPoint)
		{
			// Passing IntPtr.Zero skips returning the previous position; LineTo stops one pixel
			// short of the end point, as GDI does.
			MoveToEx(m_dc, startPoint.X, startPoint.Y, IntPtr.Zero);
			LineTo(m_dc, endPoint.X, endPoint.Y);
		}
		public void DrawLine(int startX, int startY, int endX, int endY)
		{
			MoveToEx(m_dc, startX, startY, IntPtr.Zero);
			LineTo(m_dc, endX, endY);
		}
		public void DrawRectangle(Point topLeft, Point bottomRight)
		{
			// Outlined with the pen and filled with whatever brush the DC currently holds, since
			// this class selects none.
			Rectangle(m_dc, topLeft.X, topLeft.Y, bottomRight.X, bottomRight.Y);
		}
		public void DrawArc(Point topLeft, Point bottomRight, Point startPoint, Point endPoint)
		{
			// GDI draws along the bounding ellipse from the ray through startPoint to the ray
			// through endPoint, counterclockwise by default; the two points need not lie on the
			// ellipse.
			Arc(m_dc, topLeft.X, topLeft.Y, bottomRight.X, bottomRight.Y,startPoint.X, startPoint.Y, endPoint.X, endPoint.Y);
		}
		public void DrawEllipse(Point topLeft, Point bottomRight)
		{
			Ellipse(m_dc, topLeft.X, topLeft.Y, bottomRight.X, bottomRight.Y);
		}

		#endregion

	}//end of GdiDrawing Class

}//end of Torvolio.CyUtil.Drawing Namespace
