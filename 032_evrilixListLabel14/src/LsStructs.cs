using System.Runtime.InteropServices;

namespace evrilix.ListLabel14
{
	#region Public Structs

	/// <summary>
	///  	Defines coordinates to indicate the location on the screen of the cursor. The points specified by a Point structure are relative either to the upper-left corner of the screen.
    ///	</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
	public struct PointInt
	{
		/// <summary>
		/// An integer value for the x-coordinate of the point.
		/// </summary>
		public int x;
		/// <summary>
		/// An integer value for the y-coordinate of the point.
		/// </summary>
		public int y;
	}
	
	/// <summary>
	/// Defines the toolbar that is used by the viewer.
	/// </summary>
	public struct LlToolbar
	{
		/// <summary>
		/// The size of the LlToolbar structure. This parameter must be set to sizeof(LlToolbar).
		/// </summary>
		public int nSize;
		/// <summary>
		/// Parent windows handle.
		/// </summary>
		public int hWnd;
		/// <summary>
		/// (not used at the moment).
		/// </summary>
		public int nType;
		/// <summary>
		/// (not used at the moment).
		/// </summary>
		public int hMenu;
		/// <summary>
		/// (not used at the moment).
		/// </summary>
		public int nParam;
	}

	#endregion Structs
}
