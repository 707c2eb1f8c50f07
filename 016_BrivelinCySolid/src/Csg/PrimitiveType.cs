using System;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Type of solid.
	/// </summary>
	public enum PrimitiveType : int
	{
		/// <summary>
		/// Box type.
		/// A parallepipede.
		/// </summary>
		Box,
		/// <summary>
		/// Cone type.
		/// </summary>
		Cone,
		/// <summary>
		/// Cylinder type.
		/// </summary>
		Cylinder,
		/// <summary>
		/// Sphere type.
		/// </summary>
		Sphere,
		/// <summary>
		/// Torus type.
		/// </summary>
		Torus,
		/// <summary>
		/// Wedge type.
		/// A wedge has one side cut following an angle. Faster than an AngledCut on 
		/// the same box.
		/// </summary>
		Wedge,
		/// <summary>
		/// Pyramid type.
		/// </summary>
		Pyramid,
		/// <summary>
		/// Extrusion type.
		/// </summary>
		Extrusion,
		/// <summary>
		/// Rotation type.
		/// </summary>
		Rotation,
		/// <summary>
		/// Sweep type.
		/// </summary>
		Sweep,
		/// <summary>
		/// Plane type.
		/// </summary>
		Plane,
		TreeArrangement,
		/// <summary>
		/// Complex type.
		/// A complex solid is defined by its faces.
		/// </summary>
		Complex = 100,
		/// <summary>
		/// Polygon type: a polygon extruded along its normal.
		/// </summary>
		Polygon
	}
}
