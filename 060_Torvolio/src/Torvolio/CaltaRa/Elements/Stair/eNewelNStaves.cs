namespace Torvolio.CaltaRa.Elements.Stair
{
	/// <summary>
	/// Cross-section shape shared by newel posts and staves.
	/// </summary>
	public enum eNewelNStaves
	{
		Round,
		Square,
		Freeform,
		// The callers name these; each has its own value.
		eNsCylinder, eNsFreeForm, eNsSquare, elnsRound,
	}
}
