using System;

namespace Torvolio.CySolid.Csg
{
	/// <summary>
	/// Type of boolean operation.
	/// </summary>
	public enum BooleanOperation
	{
		/// <summary>
		/// Merge two objects. This is a join in the 1D, union in the 2D and a fusion in the 3D.
		/// </summary>
		Merge,
		/// <summary>
		/// Union of two objects.
		/// </summary>
		Union,
		/// <summary>
		/// Intersection of two objects.
		/// </summary>
		Intersection,
		/// <summary>
		/// Difference of two objects.
		/// </summary>
		Difference,
		/// <summary>
		/// The four-case switches of 068 Solids/BooleanOperationPropertiesPage.cs:168-169 and Tools/BooleanTool.cs:298-299
		/// give Clear the image "imgEditObjectsMerge" and Subtraction the text "strEditObjectsDifference".
		/// </summary>
		Clear = Merge,
		Subtraction = Difference
	}
}
