namespace FenviVan.MelvaTix.Elements.Beams
{
	/// <summary>
	/// Enumartion: Arten der Balkenanordnung
	/// </summary>
	public enum eBeamOrientation
	{
		/// <summary>
		/// Schnittlinie ist senkrecht
		/// </summary>
		global,
		/// <summary>
		/// Schnittlinie ist rechtwinkelig
		/// </summary>
		right_angeled, 
		/// <summary>
		/// Der Balken bekommt einen senkrechten Verschnitt
		/// </summary>
		vertikal_full_cut, 
		/// <summary>
		/// Der Balken bekommt einen senkrechten Verschnitt, der Schnittvolumen ist so groß wie Wandbreite.
		/// </summary>
		vertikal_middle_cut, 
		/// <summary>
		/// der Balken wird durchgängig angezeigt
		/// </summary>
		vertikal_not_cut 
	}
}
