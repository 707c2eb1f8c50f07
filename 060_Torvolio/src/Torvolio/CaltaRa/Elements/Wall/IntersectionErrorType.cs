/*
 * Results of a wall intersection check; None is value 0 and the default.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	public enum IntersectionErrorType
	{
		None,
		Outside,
		Overlapping,
		Extending,
		ShortWall
	}
}
