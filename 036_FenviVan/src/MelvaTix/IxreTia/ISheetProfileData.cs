namespace FenviVan.MelvaTix.IxreTia
{
	using Torvolio.CyMath.Geo2D;

	/// <summary>
	/// Data needed to build the cross-section of a sheet profile.
	/// </summary>
	public interface ISheetProfileData
	{
		bool Create { get; }
		double ElementWidth { get; }
		double LedgeHeight { get; }

		/// <summary>
		/// Builds the 2D outline of the profile cross-section.
		/// </summary>
		Poly2 CreateCrossSectionPoly();
	}


	/// <summary>
	/// Art der Vorgabe des Trapezprofiles
	/// </summary>
	public enum eTrapezProfileTyp
	{
		/// <summary>
		/// Profile described by a few simple values, or taken from a library.
		/// </summary>
		simpleParameter,
		fromLibrary
	}
}
