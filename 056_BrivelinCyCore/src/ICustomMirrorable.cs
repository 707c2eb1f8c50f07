using System;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that mirrors itself at an axis in its own way (instead of the plain mirroring of
	/// its placement).
	/// </summary>
	public interface ICustomMirrorable
	{
		/// <summary>
		/// Mirrors the object at the axis.
		/// </summary>
		void Mirror(Line3 axis, bool createUndoEntry);
	}
}
