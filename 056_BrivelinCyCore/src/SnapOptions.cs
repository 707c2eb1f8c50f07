using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// How an <see cref="ISnapable"/> is snapped on.
	/// </summary>
	[Flags]
	public enum SnapOptions
	{
		/// <summary>no snapping on the object</summary>
		None = 0,
		/// <summary>snapping on the vertices of the snap geometry</summary>
		VertexSnap = 0x01,
		/// <summary>snapping on the extents (edges and their extensions) of the snap geometry</summary>
		OnExtents = 0x02,
		/// <summary>snapping on points interpolated along the snap geometry</summary>
		OnInterpolation = 0x04,
		/// <summary>snapping on perpendiculars to the snap geometry</summary>
		OnPerpendiculars = 0x08,
		/// <summary>snapping inside the snap geometry's polygon</summary>
		SnapInside = 0x10,
		/// <summary>the object is a reference plane for the others</summary>
		IsReference = 0x20,
		/// <summary>the object is snapped on only on request, not automatically</summary>
		NoAutoSnap = 0x40,
		/// <summary>the object is not found by hit detection while snapping</summary>
		NoHitDetection = 0x80,
		/// <summary>snapping on vertices, extents, interpolations and perpendiculars</summary>
		All = VertexSnap | OnExtents | OnInterpolation | OnPerpendiculars,
		// the options the elements name, each its own
		Geo = 0x100,
		Geometry = 0x200,
		LINE = 0x400,
		NONE = 0x800,
		NoSnap = 0x1000
	}
}
