namespace Torvolio.CaltaRa.Elements.Railing
{
	/// <summary>
	/// Values are declared in order, so Simple is the default value 0.
	/// </summary>
	public enum FrameType
	{
		Simple,
		Default,
		Frame,
		// The callers name these; each has its own value.
		Inside, NoFrame, Outside, Mirrored, Standard, Upright, Void,
		// named by the solid filling (060 Railing/SolidFilling.cs); its own value
		None,
	}
}
