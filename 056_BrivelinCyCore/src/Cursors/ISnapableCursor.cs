using System;

using Torvolio.CyMath;

namespace Torvolio.CyCore.Cursors
{
	/// <summary>
	/// A cursor whose outline snaps on the other objects of the view.
	/// </summary>
	public interface ISnapableCursor
	{
		/// <summary>
		/// The outline of the cursor at the given point in the given view.
		/// </summary>
		IGeo3D GetCursorHull(Vector3 point, ViewMapGeo viewMap);
	}
}
