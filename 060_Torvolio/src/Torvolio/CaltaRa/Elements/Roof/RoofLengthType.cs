using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements.Roof
{
	/// <summary>
	/// Kinds of roof edge whose length is measured.
	/// </summary>
	public enum RoofLengthType
	{
		EavesLength,
		RidgeLength,
		VergeLength,
		AngleLength,
		ValleyLength,
		// The callers name these; each has its own value.
		BaseLevelPlusGradientLength, First, Grat, Hips, Kehle, KneewallLength, Ortgang, Ridges, RoofLength, Traufe, ValleyCarrier, Valleys, VaulterHips, WallPlinthLength,
	}
}
