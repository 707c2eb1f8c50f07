namespace Torvolio.CaltaRa.Elements.Stair
{
	/// <summary>
	/// Identifies which stair part a material is assigned to.
	/// </summary>
	public enum eStairMaterial
	{
		Handrail,
		Newel,
		Staves,
		Covering,
		Steps,
		Stringboard,
		Flightpanel,
		// The callers name these; each has its own value.
		FlightPanel, HandrailPlates, StepHandrail, StepPlates, StringPlates,
	}
}
