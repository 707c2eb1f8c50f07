namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	/// <summary>
	/// Internal to stair geometry: selects which border polygon of a flight is built.
	/// </summary>
	internal enum eBorderPolyType
	{
		eSolidFlight,
		eInvertFlight,
		// The callers name these; each has its own value.
		eNormal,
	}
}
