namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	/// <summary>
	/// Internal to stair geometry: selects which border polygon of a flight is built.
	/// </summary>
	internal enum eBorderPolyType
	{
		eSolidFlight,
		eInvertFlight,
		// The border polygon's reader names the closed outline that eSolidFlight asks for.
		eNormal = eSolidFlight,
	}
}
