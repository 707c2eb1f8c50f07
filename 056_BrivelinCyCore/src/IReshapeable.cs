using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object whose outline can be changed point by point (reshape tool, drag points).
	/// </summary>
	public interface IReshapeable
	{
		/// <summary>
		/// The geometry that is reshaped (a line, a polygon...).
		/// </summary>
		IGeo3D GeometricData { get; }

		/// <summary>
		/// The plane the reshaped points stay in; null for none.
		/// </summary>
		Plane ReshapePlane { get; }

		bool IsModifiableBy(ReshapeModifications modification);

		void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry);
	}
}
