/*
 * Declares the profile mounting kinds and two interfaces for flat solar areas. One interface
 * covers plant properties that can be rebuilt and that report field size, row element type and
 * module projection height. The other covers counts of modules, trays and stands, plus profile
 * files and axis lengths per mounting kind.
 */
using Torvolio.CyMath;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Plants;
using Torvolio.CyVisu;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore;
using Torvolio.CyCore.Settings;
using System;

namespace Torvolio.PlugIns.SolarPlants.Flat
{
	public enum eProfileMountingType
	{
		horizontal,
		vertical,
		lengthwise,
		/// <summary>
		/// Standard follows the three directions and has the value 3.
		/// </summary>
		Standard
	}

	public interface ISolarAreaPlantProperties
	{
		void InitRebuild();

		System.Type RowElementType { get; }

		Vector2 FieldSize { get; }

		double ModulProjectionHeight { get; }
	}

	public interface ISolarAreaMountingInfo
	{
		string PlantTypeName { get;	}

		string ModuleFile { get; }

		int ModuleCntCommon { get; }

		int ModuleCntAssigned { get; }

		int TraysCnt { get; }		

		int TraysEndCnt { get; }

		string StandFile { get; }		

		int StandsCnt { get; }

		int StandsEndCnt { get; }

		string GetProfileFile(eProfileMountingType type);

		DoubleList GetProfileAxisLengths(eProfileMountingType type);
	}
}
