/*
 * Five wire positions, the center and four sides; Center is value 0 and the default.
 */
namespace Torvolio.CaltaRa.Elements.Wiring
{
	public enum WirePosType
	{
		Center,
		Left,
		Top,
		Right,
		Bottom
	}
}
