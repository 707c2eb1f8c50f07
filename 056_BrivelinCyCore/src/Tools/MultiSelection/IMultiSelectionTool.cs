using System.Collections.Generic;
using Torvolio.CyMath;

namespace Torvolio.CyCore.Tools.MultiSelection
{
	/// <summary>
	/// A tool that modifies several selected objects at once (move, rotate), each under its own
	/// constraints.
	/// </summary>
	public interface IMultiSelectionTool
	{
		/// <summary>
		/// The objects being modified.
		/// </summary>
		List<MultiSelectionModification> MultiSelection { get; }

		/// <summary>
		/// Called with the point the modification starts from.
		/// </summary>
		void InitializeConstrainPoint(Vector3 point);

		/// <summary>
		/// The present point of the modification for the object (its constrained position); the
		/// tool's current point for null.
		/// </summary>
		Vector3 GetCurrentPoint(MultiSelectionModification selectionModification);
	}
}
