namespace Torvolio.CaltaRa.Elements.Wall
{
	/// <summary>
	/// Where along a wall an intersection falls.
	/// </summary>
	public enum IntersectionLocation
	{
		None,
		Beginning,
		End,
		Between
	}
}
