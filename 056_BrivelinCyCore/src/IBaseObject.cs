/*
 * Declares what every document object shares: its identity, document and foil, selection state,
 * drawing priority, group and properties, its plan outline in a 2D view, and mirror, move, rotate
 * and transform edits.
 */
using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The common face of every object a document holds: its identity, document, foil and selection state.
	/// </summary>
	public interface IBaseObject : ICloneable
	{
		Guid ObjectGuid { get; }

		Document Document { get; }

		BFoil Foil { get; }

		bool IsSelected { get; set; }

		int DrawingPriority { get; set; }

		object Tag { get; set; }

		BGroup Group { get; set; }

		bool IsMutableBy(Modifications modification);

		Torvolio.CyMath.Geo2D.Poly2 GetPoly2D(ViewMan2D viewMan);

		/// <summary>
		/// Each edit's createUndoEntry flag sets whether the change gets an undo entry.
		/// </summary>
		void Mirror(Torvolio.CyMath.Vector3 center, Torvolio.CyMath.Vector3 axis, bool createUndoEntry);

		void Mirror(Torvolio.CyMath.Plane plane, bool createUndoEntry);

		void Move(Torvolio.CyMath.Vector3 translation, bool createUndoEntry);

		void Rotate(Torvolio.CyMath.Vector3 center, Torvolio.CyMath.Vector3 axis, double angle, bool createUndoEntry);

		void Transform(Torvolio.CyMath.Matrix4 matrix, bool createUndoEntry);

		Collections.BasePropertiesCollList Properties { get; }
	}
}
