using System;

namespace Torvolio.CyCore.V2D
{
	#region GetDrawingRectFlags Enum
	/// <summary>
	///  This enum provides flags to get more specific results when calling the methods for retrieving drawing rect informations.
	/// </summary>
	[Flags]
	public enum GetDrawingRectFlags
	{
		/// <summary>
		///  no flag set
		/// </summary>
		None = 0,
		/// <summary>
		///  only object which are also selectable by the snap tool are considered.
		/// </summary>
		SnapableObjectsOnly = 1,
		/// <summary>
		///  clears the cached version of the bounding box.
		/// </summary>
		InvalidateCache = 2
	}
	#endregion
}
