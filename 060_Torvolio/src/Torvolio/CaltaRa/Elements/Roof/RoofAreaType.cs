using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements.Roof
{
	/// <summary>
	/// Has a single value, so the default value 0 is always RoofCladdingArea.
	/// </summary>
	public enum RoofAreaType
	{
		RoofCladdingArea,
		// The callers name these; each has its own value.
		Total,
	}
}
