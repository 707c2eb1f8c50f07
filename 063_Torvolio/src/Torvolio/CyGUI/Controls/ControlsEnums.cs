using System;

namespace Torvolio.CyGUI.Controls
{
	public enum CatalogCategoryType
	{
		Objects,
		Textures,
		Materials,
		Projects,
		Backgrounds,
		NormalMaps,
		Graphics2D,
		Patterns,
		AECElements,
		ObjectGroups,
		Railings,
		// named by the ACP loader
		Doors,
		// named by the catalog and the pages' catalog file selectors, each its own
		BumpMaps,
		Profiles,
		Undefined,
		Object,
		None,
		Furniture,
		Model,
		CassettePartConstruction,
		ProductsAsm,
		SolarPanel,
		Modules,
		Openings,
		Primitives,
		Symbol,
		SymbolFile2D,
		SymbolFile3D,
		Symbols_2D,
		Objects_3D,
		// 029_TorvolioPlugInsRoofConstruction/src/RoofPanels/SolarPanelPropertiesPage.cs sets catalogFileSelector.Category to
		// SolarPanelModule where its twin 028_TorvolioPlugInsSolarPlants/src/Plants/SolarPanelPropertiesPage.cs sets it to Modules
		SolarPanelModule = Modules,
		// 019_TorvolioCyCatalog/src/Catalog.cs indexes its category folder names by (int)currentCategoryType and names slot 8,
		// AECElements, "AEC"; the catalog sets and tests its AEC category as AEC
		AEC = AECElements,
	}

	/// <summary>
	/// The numeric values are fixed, not in sequence, so they must not be renumbered.
	/// </summary>
	public enum CatalogViewType
	{
		SmallItems = 3,
		LargeItems = 0,
		Details = 1,
		// CatalogListView.CatalogView (063_Torvolio/src/Torvolio/CyGUI/Controls/CatalogListView.cs) compares the value with the list
		// view's View by number: View.LargeIcon is 0, LargeItems; View.SmallIcon is 2
		LargeIcon = LargeItems,
		SmallIcon = 2
	}

	internal enum DefaultIconType
	{
		Folder,
		DirUp,
		AnyDocument,
		OwnDocument
	}

	public enum FolderListBoxAction
	{
		Unspecified,
		ItemChanged,
		ItemAdded,
		ItemRemoved,
		ItemMoved
	}

	/// <summary>
	/// Bit flags. MoveDown is 16, and bit 8 is left unused.
	/// </summary>
	[Flags]
	public enum FolderListBoxToolbarFlags
	{
		None = 0,
		AddFolder = 1,
		RemoveFolder = 2,
		MoveUp = 4,
		MoveDown = 16,
		CheckFolders = 32,
		AddNetworkPath = 64
	}

	public enum LabelVisibility
	{
		Default,
		Never,
		Always,
		// named by the pages' numeric editors, each its own
		Hidden,
		None,
		Invisible,
		Label,
		Inner
	}

	/// <summary>
	/// The category of a numeric value, for example length, angle or area.
	/// </summary>
	public enum NumericValueType
	{
		Common,
		Length,
		Angle,
		Percentage,
		Density,
		WeightDensity,
		ThermalConductivity,
		ThermalCapacity,
		Stress,
		Ratio,
		Area,
		Volume,
		Power,
		PeakPower,
		Currency,
		Energy,
		// GlobalConfig.Units is indexed by the value (NumericEditor): the members below take the values of their
		// own units in UnitType
		/// <summary>Specific yield: energy per installed peak power (kWh/kWp).</summary>
		KWhPerKWp = 29,
		MilliMeter = 30,
		// named by the ACP loader
		Measure = 31,
		// named by the surface editor
		Integer = 32,
		// 028_TorvolioPlugInsSolarPlants/src/Flat/GenericFlatStandard/GenericFlatPropertiesPage.cs sets numPeakPower to
		// (NumericValueType)13 where its sibling page Flat/GenericFlatOpposed/GenericFlatOpposedPropertiesPage.cs sets it to PowerShort
		PowerShort = PeakPower,
		// 028_TorvolioPlugInsSolarPlants/src/Flat/Tools/DistanceOptionsControl.cs sets numDistance to LengthSpecial where its twin
		// 045_TorvolioPlugInsGraphics2D/src/DistanceOptionsControl.cs sets it to Length
		LengthSpecial = Length,
		// named by the pages and tools, each its own, with the value of its unit of the same name in UnitType
		Metric = 18,
		Distance = 33,
		DialogDistance = 34,
		ModelDistance = 35,
		Height = 36,
		SpaceUnit = 37,
		Measurement = 38,
		LengthValue = 39,
		LENGTH = 40,
		length = 41,
		CyDistance = 42,
		Size = 43,
		MeasurementInDefaultUnit = 44,
		Length1 = 45,
		Linear = 46,
		Meter = 47,
		MetricLength = 48,
		NumericValueTypeLength = 49,
		UnsignedDistance = 50,
		WallLength = 51,
		WorldLength = 52,
		vt_Distance = 53,
		wuUnit_m = 54,
		DistanceSigned = 55,
		Double = 56,
		Decimal = 57,
		Real = 58,
		RealNumber = 59,
		PositiveDouble = 60,
		PositiveRealNumber = 61,
		PositiveNumber = 62,
		PositiveValue = 63,
		Positive = 64,
		NonNegative = 65,
		Float = 66,
		Floating = 67,
		FloatingPort = 68,
		Numeric = 69,
		Value = 70,
		Absolute = 71,
		Factor = 72,
		CyNumericValueType_Double = 73,
		Decimal2Places = 74,
		Nothing = 75,
		Percent = 76,
		CurrencyValue = 77,
		CyPower = 78,
		AreaUnits = 79,
		wuUnit_m2 = 80,
		DistanceSquared = 81,
		VolumeUnits = 82,
		SpecificHeat = 83,
		AngleInDegree = 84,
		Degree = 85,
		Pitch = 86,
		Radian = 87,
		angle = 88,
		vt_Angle = 89,
		MillimeterValue = 90,
		DynamicViscosity = 91,
		// 029_TorvolioPlugInsRoofConstruction/src/RoofPanels/SolarPanelPropertiesPage.cs sets edtDepth, edtHeight and edtWidth to
		// Dimension where its twin 028_TorvolioPlugInsSolarPlants/src/Plants/SolarPanelPropertiesPage.cs sets them to Distance
		Dimension = Distance,
		// named by the thermal bridge's print dialog (dbl) and the walkthrough settings (Movement, Velocity), each its own,
		// with the value of its unit of the same name in UnitType
		dbl = 92,
		Movement = 93,
		Velocity = 94,
	}

	internal enum ShellItemType
	{
		File,
		Folder,
		SpecialFolder,
		None
	}

	/// <summary>
	/// These share the values 3 and 0 with CatalogViewType; keep the two in step.
	/// </summary>
	public enum StructuredViewType
	{
		SmallItems = 3,
		LargeItems = 0
	}
}
