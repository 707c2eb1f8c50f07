using System;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// What a multi measure (<see cref="BMeasureMulti"/>) shows, and which points one of its chains
	/// measures. <see cref="Edges"/>, <see cref="InnerWall"/>, <see cref="Opening"/> and <see cref="Sum"/>
	/// are the choices of the multi measure's properties page.
	/// </summary>
	[Flags]
	public enum MultiMeasureDisplayOptions
	{
		None = 0,
		/// <summary>The chain along x.</summary>
		X = 1,
		/// <summary>The chain along y.</summary>
		Y = 2,
		/// <summary>The total length.</summary>
		Total = 4,
		/// <summary>The wall thicknesses.</summary>
		Wall = 8,
		/// <summary>The points on the inner side of the walls.</summary>
		Doors = 16,
		/// <summary>The openings in the walls.</summary>
		Openings = 32,
		/// <summary>The outer walls meeting the measured side.</summary>
		OuterWalls = 64,
		/// <summary>Measure the building edges.</summary>
		Edges = 128,
		/// <summary>Measure the inner walls.</summary>
		InnerWall = 256,
		/// <summary>Measure the openings.</summary>
		Opening = 512,
		/// <summary>Measure the overall length.</summary>
		Sum = 1024
	}
}
