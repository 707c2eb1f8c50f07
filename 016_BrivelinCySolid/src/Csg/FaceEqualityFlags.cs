using System;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Flags to indicate how two face equality should be tested.
	/// </summary>
	[Flags()]
	internal enum FaceEqualityFlags : int
	{
		/// <summary>
		/// Nothing to test.
		/// </summary>
		None = 0,
		/// <summary>
		/// Check if the normals are opposite.
		/// </summary>
		NormalInverted = 1,
		/// <summary>
		/// Check if the normals are identical.
		/// </summary>
		Normal = 2,
		/// <summary>
		/// Check if the distance between the planes are equal.
		/// </summary>
		PlaneDistance = 16,
		/// <summary>
		/// Check of the two planes are identical.
		/// </summary>
		Plane = 32,
		/// <summary>
		/// Check if some points of the faces are identical.
		/// </summary>
		SomePoints = 256,
		/// <summary>
		/// Check if all the points of the faces are identical.
		/// </summary>
		AllPoints = 512
	}
}
