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
	}

	/// <summary>
	/// The numeric values are fixed, not in sequence, so they must not be renumbered.
	/// </summary>
	public enum CatalogViewType
	{
		SmallItems = 3,
		LargeItems = 0,
		Details = 1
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
		Always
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
