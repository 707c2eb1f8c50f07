namespace Torvolio.CaltaRa.Elements.Openings
{
	/// <summary>
	/// Values are declared in order, so None is the default value 0.
	/// </summary>
	public enum SillType
	{
		None,
		Massive,
		Profile,
		// named by the ACP loader
		Invisible,
		PhysicalObjectOnly,
		// The first commit's callers name these; each has its own value.
		BoxWithPointedEnd, Nonexisting,
	}
}
