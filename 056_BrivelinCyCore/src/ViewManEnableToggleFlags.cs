using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// How view managers behave while disabled (Document.DisableAllViewMans).
	/// </summary>
	[Flags]
	public enum ViewManEnableToggleFlags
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
	}
}
