using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Reference heights within a story that elements can attach to.
	/// </summary>
	public enum StoryLevelType
	{
		UnfinishedFloor,
		FinishedFloor,
		FinishedCeiling,
		UnfinishedCeiling,
		StoryTopLevel,
		FinishedFloorEvenWithoutRoom,
		// named by the ACP loader
		FloorLevel,
		// named by the bearer cursor and the foil's level queries, each its own
		BelowNext_NonStructural,
		BottomLevel,
		// The callers name these; each has its own value.
		Current, Structure, TopLevel,
	}
}
