namespace Torvolio.CaltaRa.Elements.Openings
{
	/// <summary>
	/// Values are declared in order, so None is the default value 0.
	/// </summary>
	public enum ShutterType
	{
		None,
		Support,
		Lintel,
		Porch,
		// The callers name these; each has its own value.
		BlindShutter, RollerShutter, RollingShutter, Simple, Slewing,
	}
}
