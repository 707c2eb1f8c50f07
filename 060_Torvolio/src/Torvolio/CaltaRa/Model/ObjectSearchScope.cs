namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Range of objects a search covers, from the whole document down to one given object.
	/// </summary>
	public enum ObjectSearchScope
	{
		Document,
		Environment,
		CurrentBuilding,
		CurrentStory,
		CurrentFoil,
		GivenObject,
		// named by the ACP loader
		ForFoil,
		SubTree,
		// named by the surface editor
		AllNoGroups,
		// named by the roof construction, parts list, start wizard, wall intersection, ArCon import and facade callers
		ActiveDocument,
		AllCategories,
		WholeModel,
		Storey,
		VisibleObjectsInCurrentAndUnderneathLevels,
		Building,
		// named by the quantity survey's facade walls (072 QuantitySurvey.cs), which passes the story; its own
		BaseStoryAndLessStories,
	}
}
