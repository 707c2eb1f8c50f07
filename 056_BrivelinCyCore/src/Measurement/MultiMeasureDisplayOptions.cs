using System;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// What a multi measure (<see cref="BMeasureMulti"/>) shows, and which points one of its chains
	/// measures. The properties page names some of them in other words: <see cref="Edges"/> are the
	/// outer walls, <see cref="Opening"/> the openings, <see cref="InnerWall"/> the points on the inner
	/// side of the walls (the doors in it) and <see cref="Sum"/> the total.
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
		Edges = OuterWalls,
		InnerWall = Doors,
		Opening = Openings,
		Sum = Total
	}
}
