using Brivelin.CyMath.Collections;

namespace Brivelin.CyAEC.Elements.Surfaces
{
	/// <summary>
	/// Is an element which wants to be displayed in <see cref="VolumesAndSurfacesDatabase"/> as area
	/// </summary>
	public interface ISurfaceAreaDisplayElement
	{
		/// <summary>
		/// The contour polygons are the basis for the area that is displayed.
		/// </summary>
		Poly3ExList Contour { get; }
	}
}
