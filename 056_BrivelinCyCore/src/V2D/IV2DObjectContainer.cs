using Torvolio.CyMath;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// A 2D object that shows other 2D objects (e.g. a plan placed in a plan): their own
	/// coordinates, mapped into the view by <see cref="Transformation"/>. Previews and prints
	/// that treat each object by itself put transformed copies of them in its place.
	/// </summary>
	public interface IV2DObjectContainer
	{
		/// <summary>
		/// The contained objects, in their own coordinates.
		/// </summary>
		V2DObjectList V2DObjects { get; }

		/// <summary>
		/// Maps the coordinates of the contained objects into those of the container.
		/// </summary>
		Matrix4 Transformation { get; }
	}
}
