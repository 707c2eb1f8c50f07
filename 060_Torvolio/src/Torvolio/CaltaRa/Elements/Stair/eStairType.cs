namespace Torvolio.CaltaRa.Elements.Stair
{
	/// <summary>
	/// Pairs construction kind (wooden or solid) with whether the element is a flight or a landing.
	/// </summary>
	public enum eStairType
	{
		WoodenStaircase,
		SolidStaircase,
		WoodenLanding,
		SolidLanding,
		// named by the ACP loader
		L_Quater,
		L_Straight,
		Quarter,
		Straight,
		// named by the stair construction's pages and tools (013), each its own
		StraightQuaterTurning,
		WinderStraight,
		WinderQuaterTurning,
		Spindle,
		Landing,
		LandingLeft,
		Lhandr,
		stStraight,
		stSplit,
		stWinder,
		STT_Top,
	}
}
