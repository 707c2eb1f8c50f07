namespace Torvolio.CaltaRa.Elements.Openings
{
	/// <summary>
	/// Values are declared in order, so None is the default value 0.
	/// </summary>
	public enum DoorFrameType
	{
		None,
		Block,
		Enclosing,
		// named by the ACP loader
		InnerFrame,
		// The callers name these; each has its own value.
		NoFrame,
	}
}
