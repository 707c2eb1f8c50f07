namespace Torvolio.CaltaRa.Elements.Openings
{
	/// <summary>
	/// Side on which the rabbet lies; None is the default value 0.
	/// </summary>
	public enum RabbetType
	{
		None,
		Inside,
		Outside,
		// named by the ACP loader
		Left,
		// The callers name these; each has its own value.
		NoRebate,
	}
}
