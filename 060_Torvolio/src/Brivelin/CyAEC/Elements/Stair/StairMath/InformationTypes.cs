/*
 * Two internal enums with explicit values: border polygon type (solid or inverted flight) and
 * flight end cut (vertical or horizontal).
 */
namespace Brivelin.CyAEC.Elements.Stair.StairMath
{
	enum eBorderPolyType
	{
		eSolidFlight = 0,
		eInvertFlight = 1
	}

	enum eFlightEndTyp
	{
		eVertikalCut = 0,
		eHorizCut= 1
	}
}
