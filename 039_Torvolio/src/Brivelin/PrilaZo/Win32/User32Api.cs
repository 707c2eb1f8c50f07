using System;
using System.Runtime.InteropServices;
using System.Drawing;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// Summary description for User32Api.
	/// </summary>
	public sealed class User32Api
	{
		#region Structs

		/// <summary>
		/// Explicit offsets give the same 16-byte layout as the Win32 RECT, with four 4-byte ints
		/// in the order left, top, right, bottom.
		/// </summary>
		[StructLayout(LayoutKind.Explicit)]
		public struct RECT
		{
			[FieldOffset(0)]
			public int Left;
			[FieldOffset(4)]
			public int Top;
			[FieldOffset(8)]
			public int Right;
			[FieldOffset(12)]
			public int Bottom;

			public RECT(int left, int top, int right, int bottom)
			{
				this.Left = left;
				this.Top = top;
				this.Right = right;
				this.Bottom = bottom;
			}

			/// <summary>
			/// Stores the edges, not the size. For example, Rectangle(10, 20, 30, 40) becomes Left
			/// 10, Top 20, Right 40, Bottom 60.
			/// </summary>
			public RECT(Rectangle rect)
			{
				this.Left = rect.Left;
				this.Top = rect.Top;
				this.Right = rect.Right;
				this.Bottom = rect.Bottom;
			}

			public Rectangle ToRectangle()
			{
				return new Rectangle(this.Left, this.Top, this.Right - this.Left, this.Bottom - this.Top);
			}
		}

		/// <summary>
		/// Layout is sequential by default, which matches the native field order expected by
		/// GetIconInfo.
		/// </summary>
		public struct ICONINFO
		{
			public bool fIcon; // Specifies whether this structure defines an icon or a cursor. A value of TRUE specifies 
			public int xHotspot; // Specifies the x-coordinate of a cursor's hot spot. 
			public int yHotspot; // Specifies the y-coordinate of the cursor's hot spot. 
			public IntPtr hbmMask; // (HBITMAP) Specifies the icon bitmask bitmap. 
			public IntPtr hbmColor; // (HBITMAP) Handle to the icon color bitmap. This member can be optional if this 
		} // structure defines a black and white icon. The AND bitmask of hbmMask is applied with the SRCAND 
		// flag to the destination; subsequently, the color bitmap is applied (using XOR) to the destination 
		// by using the SRCINVERT flag. 

		public struct LVHITTESTINFO
		{
			public POINT pt; // Specifies the x and y coordinates, in pixels; these coordinates are relative to the upper-left corner of the list-view control.
			public int flags; // Receives information about the results of a hit test.
			public int iItem; // Receives the index of the item at the position specified by the pt member, if this member is in either the LVHT_ONITEM or LVHT_ONITEMSTATEICON state. Otherwise, this member receives -1.
			public int iSubItem; // Receives the index of the subitem at the position specified by the pt member, if this member is in either the LVHT_ONITEM or LVHT_ONITEMSTATEICON state. Otherwise, this member receives 0.
		}

		public struct POINT
		{
			public int x;
			public int y;
		}

		/// <summary>
		/// The field order must match what GetScrollInfo expects, and cbSize must be set before the
		/// call.
		/// </summary>
		public struct SCROLLINFO
		{
			public int cbSize;
			public int fMask;
			public int nMin;
			public int nMax;
			public int nPage;
			public int nPos;
			public int nTrackPos;
		}

		public struct TVHITTESTINFO
		{
			public POINT pt;
			public int flags;
			public IntPtr hItem;
		}

		#endregion	// Structs

		#region Constants

		public const int DLGC_WANTARROWS = 0x0001;      /* Control wants arrow keys         */
		public const int DLGC_WANTTAB = 0x0002;      /* Control wants tab keys           */

		/// <summary>
		/// Win32 gives DLGC_WANTALLKEYS and DLGC_WANTMESSAGE the same value, 0x0004, so both flags
		/// test the same bit.
		/// </summary>
		public const int DLGC_WANTALLKEYS = 0x0004;      /* Control wants all keys           */

		public const int DLGC_WANTMESSAGE = 0x0004;      /* Pass message to control          */
		public const int DLGC_HASSETSEL = 0x0008;      /* Understands EM_SETSEL message    */
		public const int DLGC_DEFPUSHBUTTON = 0x0010;      /* Default pushbutton               */
		public const int DLGC_UNDEFPUSHBUTTON = 0x0020;      /* Non-default pushbutton           */
		public const int DLGC_RADIOBUTTON = 0x0040;      /* Radio button                     */
		public const int DLGC_WANTCHARS = 0x0080;      /* Want WM_CHAR messages            */
		public const int DLGC_STATIC = 0x0100;      /* Static item: don't include       */
		public const int DLGC_BUTTON = 0x2000;      /* Button item: can be checked      */

		public const int EM_LINESCROLL = 0x00B6;

		public const int WM_NULL = 0x0000;
		public const int WM_CREATE = 0x0001;
		public const int WM_DESTROY = 0x0002;
		public const int WM_CLOSE = 0x0010;
		public const int WM_QUIT = 0x0012;
		public const int WM_PAINT = 0x000F;
		public const int WM_THEMECHANGED = 0x031A;
		public const int WM_KEYDOWN = 0x0100;
		public const int WM_HSCROLL = 0x0114;
		public const int WM_VSCROLL = 0x0115;
		public const int WM_NCCALCSIZE = 0x0083;
		public const int WM_USER = 0x400;
		/// <summary>
		/// WM_REFLECT is 0x400 + 0x1C00 = 0x2000. Reflected messages are the original message
		/// number plus this value.
		/// </summary>
		public const int WM_REFLECT = WM_USER + 0x1c00;
		public const int WM_MOUSEMOVE = 0x0200;
		public const int WM_LBUTTONDOWN = 0x0201;
		public const int WM_LBUTTONUP = 0x0202;
		public const int WM_LBUTTONDBLCLK = 0x0203;
		public const int WM_RBUTTONDOWN = 0x0204;
		public const int WM_RBUTTONUP = 0x0205;
		public const int WM_RBUTTONDBLCLK = 0x0206;
		public const int WM_DISPLAYCHANGE = 0x007E;
		public const int WM_DWMCOMPOSITIONCHANGED = 0x0000031E;

		public const int WS_HSCROLL = 0x00100000;
		public const int WS_VSCROLL = 0x00200000;

		public const int CS_VREDRAW = 0x1;
		public const int CS_HREDRAW = 0x2;
		public const int CS_OWNDC = 0x0020;

		public const int SB_HORZ = 0;
		public const int SB_VERT = 1;
		public const int SB_CTL = 2;
		public const int SB_BOTH = 3;

		public const int SB_LINEUP = 0;
		public const int SB_LINEDOWN = 1;
		public const int SB_PAGEUP = 2;
		public const int SB_PAGEDOWN = 3;
		public const int SB_THUMBPOSITION = 4;
		public const int SB_THUMBTRACK = 5;
		public const int SB_ENDSCROLL = 8;

		public const int SIF_RANGE = 0x1;
		public const int SIF_PAGE = 0x2;
		public const int SIF_POS = 0x4;
		public const int SIF_DISABLENOSCROLL = 0x8;
		public const int SIF_TRACKPOS = 0x10;
		/// <summary>
		/// Combines all five flags: 0x1 | 0x2 | 0x4 | 0x8 | 0x10 = 0x1F. This also includes
		/// SIF_DISABLENOSCROLL.
		/// </summary>
		public const int SIF_ALL = SIF_RANGE | SIF_PAGE | SIF_POS | SIF_DISABLENOSCROLL | SIF_TRACKPOS;

		public const int SW_SCROLLCHILDREN = 0x0001;
		public const int SW_INVALIDATE = 0x0002;
		public const int SW_ERASE = 0x0004;
		public const int SW_SMOOTHSCROLL = 0x0010;

		public const int LVM_FIRST = 0x1000;
		/// <summary>
		/// LVM_FIRST + 54 = 0x1036, and the getter below is 0x1037.
		/// </summary>
		public const int LVM_SETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 54;
		public const int LVM_GETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 55;

		public const int LVS_EX_GRIDLINES = 0x00000001;
		public const int LVS_EX_SUBITEMIMAGES = 0x00000002;
		public const int LVS_EX_CHECKBOXES = 0x00000004;
		public const int LVS_EX_TRACKSELECT = 0x00000008;
		public const int LVS_EX_HEADERDRAGDROP = 0x00000010;
		public const int LVS_EX_FULLROWSELECT = 0x00000020; // applies to report mode only
		public const int LVS_EX_ONECLICKACTIVATE = 0x00000040;
		public const int LVS_EX_TWOCLICKACTIVATE = 0x00000080;
		public const int LVS_EX_FLATSB = 0x00000100;
		public const int LVS_EX_REGIONAL = 0x00000200;
		public const int LVS_EX_INFOTIP = 0x00000400; // listview does InfoTips for you
		public const int LVS_EX_UNDERLINEHOT = 0x00000800;
		public const int LVS_EX_UNDERLINECOLD = 0x00001000;
		public const int LVS_EX_MULTIWORKAREAS = 0x00002000;
		public const int LVS_EX_LABELTIP = 0x00004000; // listview unfolds partly hidden labels if it does not have infotip text
		public const int LVS_EX_BORDERSELECT = 0x00008000; // border selection style instead of highlight
		public const int LVS_EX_DOUBLEBUFFER = 0x00010000;
		public const int LVS_EX_HIDELABELS = 0x00020000;
		public const int LVS_EX_SINGLEROW = 0x00040000;
		public const int LVS_EX_SNAPTOGRID = 0x00080000; // Icons automatically snap to grid.
		public const int LVS_EX_SIMPLESELECT = 0x00100000; // Also changes overlay rendering to top right for icon mode.

		public const int TV_FIRST = 0x1100;
		/// <summary>
		/// TVM_HITTEST is 0x1100 + 17 = 0x1111. Use it with the TVHITTESTINFO overload of
		/// SendMessage.
		/// </summary>
		public const int TVM_HITTEST = (TV_FIRST + 17);
		public const int TVHT_NOWHERE = 0x0001;
		public const int TVHT_ONITEMICON = 0x0002;
		public const int TVHT_ONITEMLABEL = 0x0004;
		public const int TVHT_ONITEMSTATEICON = 0x0040;
		/// <summary>
		/// TVHT_ONITEM is 0x02 | 0x04 | 0x40 = 0x46. It matches a hit on the icon, the label or the
		/// state icon.
		/// </summary>
		public const int TVHT_ONITEM = (TVHT_ONITEMICON | TVHT_ONITEMLABEL | TVHT_ONITEMSTATEICON);
		public const int TVHT_ONITEMINDENT = 0x0008;
		public const int TVHT_ONITEMBUTTON = 0x0010;
		public const int TVHT_ONITEMRIGHT = 0x0020;
		public const int TVHT_ABOVE = 0x0100;
		public const int TVHT_BELOW = 0x0200;
		public const int TVHT_TORIGHT = 0x0400;
		public const int TVHT_TOLEFT = 0x0800;

		public const int NULL = 0;
		public const int HWND_BROADCAST = 0xFFFF;
		public const int MK_CONTROL = 0x0008;

		/// <summary>
		/// A negative index, which selects the window style in GetWindowLong and SetWindowLong.
		/// </summary>
		public const int GWL_STYLE = (-16);
		#endregion	// Constants

		[DllImport("User32.dll", CharSet = CharSet.Auto)]
		public static extern IntPtr GetFocus();
		[DllImport("User32.dll")]	//P/Invoke Attribute
		public static extern IntPtr GetDC(IntPtr hWnd);
		[DllImport("User32.dll")]	//P/Invoke signature begins with Extern Method
		public static extern int ReleaseDC(IntPtr hWnd, IntPtr hDC);
		[DllImport("User32.dll")]
		public static extern IntPtr SendMessage(IntPtr hWnd, int Msg, IntPtr wParam, IntPtr lParam);
		[DllImport("User32.dll")]
		public static extern int SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);
		[DllImport("User32.dll", CharSet = CharSet.Auto)]
		public static extern int SendMessage(IntPtr hWnd, int Msg, int wParam, ref TVHITTESTINFO hti);
		[DllImport("User32.dll")]
		public static extern int PostMessage(IntPtr hWnd, int Msg, int wParam, int lParam);
		[DllImport("User32.dll")]
		public static extern int RegisterWindowMessage(string lpString);
		[DllImport("User32.dll")]
		public static extern int ShowScrollBar(IntPtr hWnd, int wBar, int bShow);
		[DllImport("User32.dll")]
		public static extern int GetWindowLong(IntPtr hwnd, int nIndex);
		[DllImport("User32.dll")]
		public static extern int SetWindowLong(IntPtr hwnd, int nIndex, int dwNewLong);
		[DllImport("User32.dll")]
		public static extern bool GetScrollInfo(IntPtr hWnd, int fnBar, ref SCROLLINFO info);
		/// <summary>
		/// SetLastError lets a failure code be read with Marshal.GetLastWin32Error right after the
		/// call.
		/// </summary>
		[DllImport("User32.dll", SetLastError = true)]
		public static extern int DestroyIcon(IntPtr hIcon);
		/// <summary>
		/// The bitmaps returned in hbmMask and hbmColor are new handles, and the caller is
		/// responsible for deleting them.
		/// </summary>
		[DllImport("User32.dll")]
		public static extern bool GetIconInfo(IntPtr hIcon, out ICONINFO piconinfo);

		[System.Runtime.InteropServices.DllImport("User32.dll")]
		public static extern IntPtr SetFocus(IntPtr hWnd);

		[System.Runtime.InteropServices.DllImport("User32.dll")]
		public static extern int ScrollWindowEx(IntPtr hWnd, int XAmount, int YAmount,
			IntPtr lpRect, IntPtr lpClipRect, IntPtr hRgnUpdate, IntPtr lpRectUpdate, int flags);

		[DllImport("User32.dll")]
		public static extern bool MessageBeep(int uType);

		/// <summary>
		/// The private constructor stops instances from being created. All members are static or
		/// constant.
		/// </summary>
		private User32Api()
		{
		}
	}
}
