/*
 * Two ways to cut a stair flight's end: vertical or horizontal.
 */
namespace Torvolio.CaltaRa.Elements.Stair.StairMath
{
	internal enum eFlightEndTyp
	{
		eVertikalCut,
		eHorizCut
	}
}
