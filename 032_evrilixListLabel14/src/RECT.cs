using System.Drawing;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// A Win32 rectangle of four 32-bit values (left, top, right, bottom) as the engine passes it.
	/// Converts to and from a Rectangle, which holds width and height instead of right and bottom.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct RECT
	{
		public int left;
		public int top;
		public int right;
		public int bottom;

		public static explicit operator Rectangle(RECT rect)
		{
			return Rectangle.FromLTRB(rect.left, rect.top, rect.right, rect.bottom);
		}

		public static explicit operator RECT(Rectangle rectangle)
		{
			RECT rect;
			rect.left = rectangle.Left;
			rect.top = rectangle.Top;
			rect.right = rectangle.Right;
			rect.bottom = rectangle.Bottom;
			return rect;
		}
	}
}
