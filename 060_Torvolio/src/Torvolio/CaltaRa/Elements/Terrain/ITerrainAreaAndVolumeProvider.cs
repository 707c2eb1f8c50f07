/*
 * Terrain contract with read-only heights and settable area, above- and below-ground volumes, and
 * an excavation Solid.
 */
using Torvolio.CySolid;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	public interface ITerrainAreaAndVolumeProvider
	{
		double Height { get; }

		double HeightBelowGround { get; }

		double Area { get; set; }

		double VolumeAboveGround { get; set; }

		double VolumeBelowGround { get; set; }

		Solid ExcavationSolid { get; set; }
	}
}
