using Brivelin.CySolid;

namespace Brivelin.CyAEC.Elements.Terrain
{
	/// <summary>
	/// Is an element which wants to be displayed in <see cref="VolumesAndSurfacesDatabase"/> and receives an aggregated value
	/// </summary>
	public interface ITerrainAreaAndVolumeProvider
	{
		/// <summary>
		/// Height and HeightBelowGround are inputs; the aggregated values below are written back
		/// into this element.
		/// </summary>
		double Height { get; }

		double HeightBelowGround { get; }

		/// <summary>
		/// Is receiving an aggregated value
		/// </summary>
		double Area { get; set; }

		/// <summary>
		/// Is receiving an aggregated value
		/// </summary>
		double VolumeAboveGround { get; set; }

		/// <summary>
		/// Is receiving an aggregated value
		/// </summary>
		double VolumeBelowGround { get; set; }

		/// <summary>
		/// The solid used when volumes are calculated for excavation.
		/// </summary>
		Solid ExcavationSolid { get; set; }
	}
}
