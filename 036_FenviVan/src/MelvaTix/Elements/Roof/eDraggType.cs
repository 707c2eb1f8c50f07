namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Die Form der Dachfläche und seiner Ziehart bei Dg-Flächen
	/// </summary>
	public enum eDraggType
	{
		/// <summary>
		/// Rechteckige Fläche / Gleichlange Sparren
		/// </summary>
		rectangle,
		/// <summary>
		/// Trapezförmige Fläche / Sparrenverlängerung
		/// </summary>
		trapezium,
		/// <summary>
		/// Dreieckige Fläche / nur firstseitige Verlängerung
		/// </summary>
		triangle
	}
}
