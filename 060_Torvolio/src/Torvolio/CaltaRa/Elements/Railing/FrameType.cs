namespace Torvolio.CaltaRa.Elements.Railing
{
	/// <summary>
	/// Values are declared in order, so Simple is the default value 0.
	/// </summary>
	public enum FrameType
	{
		Simple,
		Default,
		Frame
	}
}
