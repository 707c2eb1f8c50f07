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
		// The callers name this one; it has its own value.
		BoxWithPointedEnd,
		// The sill page writes "no sill" as None (its option index 0) and reads it under this name.
		Nonexisting = None,
	}
}
