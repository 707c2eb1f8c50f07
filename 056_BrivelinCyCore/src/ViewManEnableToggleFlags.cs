using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// How view managers behave while disabled (Document.DisableAllViewMans).
	/// </summary>
	[Flags]
	public enum ViewManEnableToggleFlags : long
	{
		None = 0,
		WaitCursor = 1 << 0,
		AccumulateUpdates = 1 << 1,
		AddShowFreezeAndFlip = 1 << 2,
		FlagViewMan3DAllRedrawing = 1 << 3,
		Geometric = 1 << 4,
		Insert = 1 << 5,
		Interim = 1 << 6,
		Persistent = 1 << 7,
		SetCurrentListCtrlCursorAdditionalPlace = 1 << 8,
		SetPropertiesDataVisibility = 1 << 9,
		TA = 1 << 10,
		Tools = 1 << 11,
		Undoable = 1 << 12,
		Update = 1 << 13,
		Visualization = 1 << 14,
		Elements = 1 << 15,
		Unselect = 1 << 16,
		Procs = 1 << 17,
		All = ~None,
		all = ~None,
		// named by the ACP loader
		Animation = 1 << 18,
		Geometry = 1 << 19,
		// named by the surface editor
		NoRedraw = 1 << 20,
		// named by the tools and elements of the parts
		ALL = 1L << 21,
		All3D = 1L << 22,
		CheckIfEnabled = 1L << 23,
		Command = 1L << 24,
		Curturing = 1L << 25,
		DisableComponentManager = 1L << 26,
		DoEvents = 1L << 27,
		Graphics = 1L << 28,
		Highlighting = 1L << 29,
		Interface = 1L << 30,
		KeepViewManFromErasing = 1L << 31,
		Live = 1L << 32,
		Marker = 1L << 33,
		ModelSpace = 1L << 34,
		NoRendering = 1L << 35,
		Options = 1L << 36,
		ProcessInvalidate = 1L << 37,
		RENDER_VIEWMAN = 1L << 38,
		Redraw = 1L << 39,
		SkipWriteLocked = 1L << 40,
		SnapPoints = 1L << 41,
		ThreeD = 1L << 42,
		ToggleLevelViewMans = 1L << 43,
		ToolPreviewObjects = 1L << 44,
		UPDATE_VIEWS = 1L << 45,
		UpdateProcessLocation = 1L << 46,
		UserInterface = 1L << 47,
		ViewManEnableClientNotification = 1L << 48,
		ViewManEnableSceneNotification = 1L << 49,
		Viewing = 1L << 50,
		Visu = 1L << 51,
		updateMask = 1L << 52,
		Top3DOnly = 1L << 53,
		DRAW2D = 1L << 54,
		ViewMansOnlyFlag = 1L << 55,
		Both = 1L << 56,
		Opening = 1L << 57,
		Layout = 1L << 58,
		RedrawViews = 1L << 59,
		eViewBlockRequired = 1L << 60,
		IgnoreIsValidMode = 1L << 61,
		ToggleViewMans = 1L << 62,
		CauseRefresh = 1L << 63,
		// no bit is left for the other names that the parts 036, 037, 050, 060 and 078 pass (they stay AccumulateUpdates)
		// the same as another member, as a caller shows:
		/// <summary>014 Wall/ExtendWallTool.cs HighlightWalls disables with External where its twin 060 CaltaRa/Elements/Wall/ExtendWallTool.cs (ShowTopViewEdgesBla) names Insert.</summary>
		External = Insert,
		/// <summary>060 CaltaRa/Elements/BaseSurfaceArea.cs OnUpdateOpenings; its twin 060 Brivelin/CyAEC/Elements/BaseSurfaceArea.cs names Visualization.</summary>
		NonSnapInformationViewMans = Visualization,
		/// <summary>021 Torvolio/PlugIns/Quantities/QuantitiesViewer.cs passes Long | Short where its twin 021 Brivelin/PlugIns/Quantities/QuantitiesViewer.cs passes All.</summary>
		Long = All,
		Short = All,
	}
}
