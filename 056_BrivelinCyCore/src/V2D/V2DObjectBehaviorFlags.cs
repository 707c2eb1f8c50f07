using System;

namespace Torvolio.CyCore.V2D
{
	/// <summary>
	/// How a 2D view object behaves: visible, selectable, snapable...
	/// </summary>
	[Flags]
	public enum V2DObjectBehaviorFlags : long
	{
		None = 0,
		Visible = 1L << 0,
		Selectable = 1L << 1,
		Snapable = 1L << 2,
		SupportObject = 1L << 3,
		DontSaveToSymbol = 1L << 4,
		Infinite = 1L << 5,
		DrawSelectedOnly = 1L << 6,
		DrawHighlightedOnly = 1L << 7,
		DontCursorLines = 1L << 8,
		DrawAlwaysNormal = 1L << 9,
		Active = 1L << 10,
		AdaptColor = 1L << 11,
		AddToSection = 1L << 12,
		AddToTopView = 1L << 13,
		Angulable = 1L << 14,
		CAN_MOVE = 1L << 15,
		// Own bits, read with Selectable by V2DObject.Selectable.
		CanBeSelected = 1L << 27,
		CantMove = 1L << 17,
		CantRotPtM = 1L << 18,
		ComputeClosestPoint = 1L << 19,
		Displayable = 1L << 20,
		DrawAsNestedObject = 1L << 21,
		Dynamic = 1L << 22,
		Exportable = 1L << 23,
		FIXED_LINETYPE = 1L << 24,
		FIXED_LINEWIDTH = 1L << 25,
		FOREGROUND = 1L << 26,
		HARD = 1L << 28,
		HighlightableByDrawingLayer = 1L << 29,
		IgnoreInsertion = 1L << 30,
		IsEnabled = 1L << 31,
		IsRender = 1L << 32,
		// own bit (see CanBeSelected)
		IsSelectable = 1L << 50,
		LayerChangable = 1L << 34,
		Measureable = 1L << 35,
		Modifiable = 1L << 36,
		Movable = 1L << 37,
		MoveableToLayer = 1L << 38,
		NotPrintable = 1L << 39,
		// 060_Torvolio/src/Brivelin/CyAEC/Elements/BaseRoofPanel.cs:212 inserts the roof panel's section mesh with
		// Selectable | ObjectTransformable where its Torvolio copy (Torvolio/CaltaRa/Elements/BaseRoofPanel.cs:234)
		// names ReplaceableObject | SelectableObject.
		ObjectTransformable = ReplaceableObject,
		ObofIgnoreDirection = 1L << 41,
		ObofNoHighlighting = 1L << 42,
		ObofResponsibleForDrawing = 1L << 43,
		Overlay = 1L << 44,
		PolyHatchLines = 1L << 45,
		PreviewAndDeleteWhenReady = 1L << 46,
		Printable = 1L << 47,
		ReplaceableObject = 1L << 48,
		RequiresZBuffer = 1L << 49,
		// 060_Torvolio/src/Brivelin/CyAEC/Elements/Layer/BaseLayoutProperties.cs:382 draws the layer preview's
		// separators with ReshapeHandlesVisible | VertexHandlesVisible where its Torvolio copy
		// (Torvolio/CaltaRa/Elements/Layer/CaltaRa.cs:503) names Modifiable | UserEditable.
		ReshapeHandlesVisible = Modifiable,
		STATIC = 1L << 51,
		ScaleDisabled = 1L << 52,
		// SelectAllowed stands for Selectable: every bit of the flags word is named by a built file.
		SelectAllowed = Selectable,
		SelectByHatch = 1L << 54,
		SelectableByDrawingLayer = 1L << 55,
		// the same (see ObjectTransformable)
		SelectableObject = Selectable,
		Shadow = 1L << 57,
		ShowBorder = 1L << 58,
		SmoothScaling = 1L << 59,
		// Own bits, read with Snapable by V2DObject.Snapable (the plan view's snapping).
		SnapAllowed = 1L << 40,
		Snappable = 1L << 16,
		Thickenable = 1L << 62,
		UserEditable = 1L << 63,
		VisibleChangable = 1L << 33,
		VisibleInLinework = 1L << 53,
		VisisbleInFill = 1L << 56,
		XY = 1L << 60,
		// The flags that only the solar plants plug-in passes and that no code reads (not copied, extents by
		// distance, constant line properties, not clippable, try the camera, cached transformed coordinates) share
		// one bit: the other 63 bits are named by built files.
		NoCopy = 1L << 61,
		DistanceExtents = 1L << 61,
		ConstLineProps = 1L << 61,
		NotClippable = 1L << 61,
		TryCam = 1L << 61,
		CacheTransformCoordinates = 1L << 61,
		// Every behaviour but drawing only while selected or highlighted: 060 BaseOpening.cs InsertOpeningFilling2DRep
		// draws an opening's filling with All, and its override in BaseDoor.cs marks the filling DrawSelectedOnly by
		// itself, only for a bordered door ("drawn only while the door is selected").
		All = ~(DrawSelectedOnly | DrawHighlightedOnly),
		Default = Visible | Selectable | Snapable,
		// the default flags under a second name (AECElement's measure lines, which are drawn only when visible)
		DefaultFlags = Default,
		// The value its name gives, which the callers cast for plainly drawn entities
		// (036_FenviVan/src/MelvaTix/Elements/Roof/Cladding/SheetBaseElement.cs:276, 071_MelviZa/src/A/DxfDrawing.cs:330).
		BehaviorFlags7 = 7,
		// 036_FenviVan/src/MelvaTix/Elements/Roof/BaseRoofShape.cs:2116 draws the same fallback roof surfaces as
		// BaseDormerShape.cs:168 with eV2DViewInaktiveTransition | eV2DReshapeable | eV2DTouchable, which stand there as
		// Visible | Modifiable | Selectable.
		VisibleSelectable = Visible | Modifiable | Selectable,
	}
}
