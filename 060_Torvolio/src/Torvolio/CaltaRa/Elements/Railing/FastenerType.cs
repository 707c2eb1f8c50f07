namespace Torvolio.CaltaRa.Elements.Railing
{
	/// <summary>
	/// Direction of the fastener; None is the default value 0.
	/// </summary>
	public enum FastenerType
	{
		None,
		Vertical,
		Horizontal,
		// The callers name these; each has its own value.
		NoFastener, Standard,
	}
}
