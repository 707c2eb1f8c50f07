/*
 * Contract for elements that expose a read-only contour as a Poly3ExList.
 */
using Torvolio.CyMath.Collections;

namespace Torvolio.CaltaRa.Elements.Surfaces
{
	public interface ISurfaceAreaDisplayElement
	{
		Torvolio.CyMath.Collections.Poly3ExList Contour { get; }
	}
}
