namespace Torvolio.CaltaRa
{

	/// <summary>
	/// Art des aktuell aktiven Fortschrittstextes
	/// </summary>
	public enum ProgressTextType
	{
		/// <summary>
		/// Fortschritt betrifft einen anderen als den folgenden Fall
		/// </summary>
		Common,

		/// <summary>
		/// Fortschritt betrifft Elemente
		/// </summary>
		Element,

		/// <summary>
		/// Fortschritt betrifft ein Clipping-Element
		/// </summary>
		ClippingElement
	}
	/// <summary>
	/// Definiert, welche Elemente durchsucht werden.
	/// </summary>
	public enum EnvironmentSearchOptions {
		/// <summary>
		/// Members take 0 to 3 in declaration order, so reordering them changes the numbers.
		/// </summary>
		Buildings,

		CurrentBuilding,

		CurrentStory,
		/// <summary>
		/// Nur die markierten Objekte werden verwendet.
		/// </summary>
		SelectedItems
	}
	public enum AECCategoryType
	{
		/// <summary>
		/// Custom is 99 and the catalogue types start at 100. Members without a value count on from
		/// the one before: Doors is 101, Windows 103 and PowerSymbols 116.
		/// </summary>
		Custom = 99,
		DoorConstructions = 100,
		Doors,
		WindowConstructions = 102,
		/// <summary>
		/// Inserting a member here would shift every later number.
		/// </summary>
		Windows,
		RoofWindows,
		Layouts,
		BarArrangement,
		SolarPanels,
		SolidConstructions,
		Profiles,
		ObjectGroups,
		Fittings,
		Blinds,
		Shutters,
		Railings,
		Fences,
		PowerSymbols,
		LightBulbllComponent,
		RadiatorComponent,
		LightStripComponent,
		PLUFile,
		// named by the ACP loader
		Window,
		RoofWindow,
		// named by the plug-ins' pages and tools (constructional parts, solar plants, roof construction, terrain,
		// power plan), each its own
		WindowLibrary,
		DoorLibrary,
		WindowConstructionLibrary,
		WallLayout,
		CassettePartConstruction,
		ParametricElementImportExport,
		GenericWindow,
		Railing,
		CategoryPlantProfile,
		ProfileCategory,
		CATEGORY_SOLARPANEL,
		Plant,
		Profile,
		BuiltInElement,
		SDS2Data,
		SolarQuarivik,
		SolarPanelModule,
		Fence,
		erbin,
		ProfileFrames,
		InteriorObjects,
	}
}
