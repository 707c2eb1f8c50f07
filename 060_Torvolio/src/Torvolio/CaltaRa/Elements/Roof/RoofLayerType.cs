/*
 * Three roof layer positions, valued 0 to 2 in declaration order.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements.Roof
{
	public enum RoofLayerType
	{
		RoofConstruction,
		RoofCladdingTop,
		RoofConstructionBottom
	}
}
