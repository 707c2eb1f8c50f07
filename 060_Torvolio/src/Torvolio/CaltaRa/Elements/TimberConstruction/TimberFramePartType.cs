/*
 * Timber frame part kinds, numbered 0 to 6 in declaration order.
 */
namespace Torvolio.CaltaRa.Elements.TimberConstruction
{
	public enum TimberFramePartType
	{
		SillPlate,
		BottomPlate,
		Stud,
		TopPlate,
		Nogging,
		Replacement,
		AdditionalWood
	}
}
