namespace FenviVan.MelvaTix.Elements.BeamTools
{
	using System;
	using Torvolio.CyCore.Tools;


	/// <summary>
	/// Flags für die Punkt, Linien-, Flächenerkennung
	/// </summary>
	[Flags]
	public enum CursorBeamSelectFlags
	{
		/// <summary>
		/// Nach einem SelectedBeam suchen
		/// </summary>
		boxed = 1,
		/// <summary>
		/// Planarbeam Pfeil-Planeo suchen?
		/// </summary>
		boxArrow = 2,
		/// <summary>
		/// Look for a plane of a planar beam box?
		/// </summary>
		boxPlane = 4,
		/// <summary>
		/// Eine Balkenaxt suchen?
		/// </summary>
		line = 8,
		/// <summary>
		/// Eine Balkenebene suchen?
		/// </summary>
		plane = 16,
		/// <summary>
		/// Ein Balken-Mitte suchen?
		/// </summary>
		cross = 32,

		/// <summary>
		/// Further search targets; each value is its own bit so they can be combined.
		/// </summary>
		systemAxis = 64,
		systemNodes = 128,
		hipBirdMouthFree = 256,
		surfaceUnderCursor = 512	
	}
}
