/*
 * Sorts a building wall into inner, complete outer or partial outer.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	public enum BuildingWallType
	{
		Inner,
		CompleteOuter,
		PartialOuter
	}
}
