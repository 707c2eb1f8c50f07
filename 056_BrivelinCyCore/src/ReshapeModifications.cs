using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The ways a reshapeable object (IReshapeable) lets its outline be changed.
	/// </summary>
	[Flags]
	public enum ReshapeModifications
	{
		None = 0,
		Resize = 1 << 0,
		Move = 1 << 1,
		Scale = 1 << 2,
		// named by the elements and tools, each its own
		Moving = 1 << 3,
		FaceBoundsModification = 1 << 4,
		PlaneModification = 1 << 5,
		EdgeModification = 1 << 6,
		RelocateXY = 1 << 7,
		EditFormula = 1 << 8,
		Copy = 1 << 9,
		Rotate = 1 << 10,
		Mirror = 1 << 11,
		AddRemovePoints = 1 << 12,
		MovePoints = 1 << 13,
		ROTATE = 1 << 14,
		// named by the terrain outer wall (060 CaltaRa/Elements/Terrain/OuterWall.cs), each its own
		MovePoint = 1 << 15,
		InsertPoint = 1 << 16,
		DeletePoint = 1 << 17,
		// named by the railing (060 CaltaRa/Elements/BaseRailing.cs IsModifiableBy), its own
		Movable = 1 << 18,
		/// <summary>The same statement of 060 Brivelin/CyAEC/Elements/BaseSolidConstruction.cs (IsModifiableBy) names Move.</summary>
		Orten = Move,
		/// <summary>The same statement of 051 ConstructionalParts/Building/ExtendBuildingTool.cs names Moving.</summary>
		Translation = Moving,
	}
}
