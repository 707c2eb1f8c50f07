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
	}
}
