namespace Torvolio.CaltaRa.Elements.Stair
{
	/// <summary>
	/// None is the default zero value, so an unset field means no railing.
	/// </summary>
	public enum eRailform
	{
		None,
		Type01,
		Type02,
		Type03,
		// The callers name these; each has its own value.
		eRfType1, eRfType2, eRfType3,
	}
}
