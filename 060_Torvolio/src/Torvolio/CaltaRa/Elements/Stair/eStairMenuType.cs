namespace Torvolio.CaltaRa.Elements.Stair
{
	/// <summary>
	/// Stair layout offered in the menu; declaration order fixes the underlying values.
	/// </summary>
	public enum eStairMenuType
	{
		StraightStairCase,
		AngleStairCase,
		LandingStairCase,
		// The callers name these; each has its own value.
		StairMenu2Points, StairMenuLanding, StairMenuPolyward,
	}
}
