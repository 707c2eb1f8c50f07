using System;
using System.Collections.Generic;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that other objects and tools snap on: it gives the geometry the snap lines are
	/// built from, the directions in which no snap line runs and which objects it accepts as
	/// snap partners.
	/// </summary>
	public interface ISnapable
	{
		/// <summary>
		/// Whether the other snapable is a valid snap partner of this one.
		/// </summary>
		bool CheckValid(ISnapable otherSnabObject);

		/// <summary>
		/// How this object is snapped on.
		/// </summary>
		SnapOptions SnapOptions { get; }

		/// <summary>
		/// The directions in which no snap line runs (null: none restricted).
		/// </summary>
		Vector3List RestrictedDirs { get; }

		/// <summary>
		/// The geometry the snap lines are built from in the given view (null: nothing to snap on).
		/// </summary>
		IGeo3D GetSnapGeo(ViewMan viewMan = null);

		/// <summary>
		/// Further object types snapped on when a snap line already runs inside this object's
		/// polygon (null: none).
		/// </summary>
		List<Type> IncludeSnapTypes { get; }
	}
}
