namespace Torvolio.CaltaRa.Elements.Stair
{
	/// <summary>
	/// Cross-section shape shared by newel posts and staves.
	/// </summary>
	public enum eNewelNStaves
	{
		Round,
		Square,
		Freeform
	}
}
