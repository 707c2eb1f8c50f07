namespace Torvolio.CaltaRa.Elements.Roof
{
	/// <summary>
	/// The visibility sub types of a roof's edges, numbered from 1: sub type n is the edge type
	/// n - 1 of CyRoofEdgeInfo (2 eaves, 3 ridge, 5 verge, 7 and 8 hips, 9 and 10 valleys).
	/// </summary>
	public enum ObjectSubSetType
	{
		VisibilitySubType2 = 1,
		VisibilitySubType3 = 2,
		VisibilitySubType5 = 4,
		VisibilitySubType7 = 6,
		VisibilitySubType8 = 7,
		VisibilitySubType9 = 8,
		VisibilitySubType10 = 9
	}
}
