using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// Why the views of a document are redrawn (Document.UpdateAllViews).
	/// </summary>
	public enum ViewUpdateReason
	{
		None,
		InvalidateView,
		ClearCursor,
		Nothing,
		ReplaceCursor,
		DrawCursor,
		DrawOldCursor,
		ChangeInView,
		Color,
		Normal,
		ObjectManipulation,
		SelectionChanged,
		ViewSettings,
		Wait,
		reasonAccu,
        /// <summary>Only the temporary (cursor) display changes; the document stays as it is.</summary>
        TemporaryOnly,
		// named by the tools, dialogs and views of the parts, each its own
		ActiveFoilChanged,
		DrawDynamicFast,
		eNone,
		eSelection,
		NONE,
		Selection,
		TransientOjectsChanged,
		Undefined,
		UpdateCursor,
		ViewManVisibility,
		ViewNameChanged,
		VisibilitiesChanged,
		Visibility,
	}
}
