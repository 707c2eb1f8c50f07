using Torvolio.CyMath;

namespace Torvolio.CyCore
{
	/// <summary>
	/// An object that can be resized by dragging (its box or its length).
	/// </summary>
	public interface IResizableObject
	{
		/// <summary>
		/// The geometry that is resized.
		/// </summary>
		IGeo3D ResizeData { get; }

		/// <summary>
		/// The plane the resize happens in; null for none.
		/// </summary>
		Plane ResizePlane { get; }

		bool CanDoModification(ResizeModifications modification);
	}
}
