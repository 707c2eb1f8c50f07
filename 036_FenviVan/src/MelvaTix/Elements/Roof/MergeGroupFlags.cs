namespace FenviVan.MelvaTix.Elements.Roof
{
	using Torvolio.CaltaRa.Elements.Roof;
	using System;
	
	/// <summary>
	/// Übergabe der Flags an die geometry.dll
	/// </summary>
	[Flags]
	public enum MergeGroupFlags
	{	
		/// <summary>
		/// Sind die 3D-Werkzeuge zusammengeführt?
		/// </summary>
		merged_3D = 1,
		/// <summary>
		/// Dachgaube zur Überstametrik verwendet
		/// </summary>
		building_extension = 2,
		/// <summary>
		/// Die Dachelement bilden die Ortgangverkleidung
		/// </summary>
		without_verge_cornice = 4
	}
}
