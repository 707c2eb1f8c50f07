/*
 * Lists the predefined opening representations: default, sliding door and folding door.
 */
namespace Brivelin.CyAEC.Elements.Openings
{
	public enum PredefinedRepresentationType
	{ 
		Default, 
		SlidingDoor, 
		FoldingDoor 
	}
}
