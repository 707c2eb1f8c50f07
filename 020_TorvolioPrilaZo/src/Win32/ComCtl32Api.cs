using System;
using System.Runtime.InteropServices;

namespace Torvolio.PrilaZo.Win32
{
	/// <summary>
	/// wrap _comctl32.dll_ common control library
	/// </summary>
	public sealed class ComCtl32Api
	{
		#region structures

		/// <summary>
		/// helper structure for determining the version
		/// of the comctl library
		/// </summary>
		public struct DLLVERSIONINFO
		{
			/// <summary>
			/// size of this structure
			/// </summary>
			public Int32 cbSize;

			/// <summary>
			/// major version
			/// </summary>
			public Int32 dwMajorVersion;

			/// <summary>
			/// minor version
			/// </summary>
			public Int32 dwMinorVersion;

			/// <summary>
			/// build number
			/// </summary>
			public Int32 dwBuildNumber;

			/// <summary>
			/// platform id
			/// </summary>
			public Int32 dwPlatformID;
		}

		#endregion

		#region comctl32 wrapper

		/// <summary>
		/// wrapper comctl32.dll -> DllGetVersion
		/// </summary>
		/// <param name="s">version info structure</param>
		/// <returns>success of this method</returns>
		[DllImport("ComCtl32.dll")]
		public static extern int DllGetVersion(ref DLLVERSIONINFO s);

		/// <summary>
		/// wrapper comctl32.dll -> ImageList_Add
		/// </summary>
		/// <param name="hImageList">handle to the image list</param>
		/// <param name="hBitmap">handle to the bitmap, which you want to put into the image list</param>
		/// <param name="hMask">handle to the monochrome bitmap for the mask (or if you don't work with masks
		/// just pass IntPtr.Zero here</param>
		/// <returns>success of this method</returns>
		public static Boolean ImageList_Add(
			IntPtr hImageList,
			IntPtr hBitmap,
			IntPtr hMask
		)
		{
			return ImageList_AddIndex(hImageList, hBitmap, hMask) != -1;
		}

		/// <summary>
		/// comctl32.dll -> ImageList_Add, returns the index of the new image or -1
		/// </summary>
		[DllImport("ComCtl32.dll", EntryPoint = "ImageList_Add")]
		private static extern int ImageList_AddIndex(
			IntPtr hImageList,
			IntPtr hBitmap,
			IntPtr hMask
		);

		#endregion

		/// <summary>
		/// private constructor, no instances
		/// </summary>
		private ComCtl32Api()
		{ 
		}
	}
}
