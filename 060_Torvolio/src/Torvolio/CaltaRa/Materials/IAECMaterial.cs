/*
 * Contract for a building material that combines identity (Guid, name, token, flags) with a
 * visualization material, a set of physical properties and a Hashtable of custom parameters. It
 * can be cloned and disposed. Its visualization material can be cloned, disposed, updated from a
 * MaterialList, or have its index reset.
 */
using System;
using System.Collections;
using Torvolio.CyCore;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Materials
{
	public interface IAECMaterial : ICloneable, IDisposable, IMaterialInfo
	{
		Guid MaterialGuid { get; }

		string Name { get; set; }

		string Token { get; }

		MaterialFlags MaterialFlags { get; set; }

		IMaterial VisuMaterial { get; }

		int VisuMaterialIndex { get; }

		object Tag { get; set; }

		double RawDensity { get; }

		double WeightDensity { get; }

		double ThermalConductivity { get; }

		double SpecificThermalCapacity { get; }

		double DiffusionResistanceMin { get; }

		double DiffusionResistanceMax { get; }

		double CompressiveStrength { get; }

		double TensileStrength { get; }

		double YieldPoint { get; }

		double ElasticModulus { get; }

		double ShearModulus { get; }

		double PoissonRatio { get; }

		double TemperatureStrainRatio { get; }

		Hashtable CustomParameters { get; }

		void CloneVisuMaterial();

		void DisposeVisuMaterial();

		void UpdateVisuMaterials(MaterialList visuMaterials);

		void ResetVisuMaterialIndex();
	}
}
