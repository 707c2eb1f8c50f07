using System;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The changes an object can be asked about (BaseObject.IsMutableBy) and put through. The
	/// single-axis values combine into the general ones (Move = MoveX | MoveY | MoveZ...).
	/// </summary>
	[Flags]
	public enum Modifications
	{
		None = 0,
		// 075_TorvolioZenlaFen/src/MDIParent.CategoryToolsAndHowButtons.cs starts the selection's flags at 0 where 003's MDIParent.CategoryToolsAndHowButtons.cs
		// starts them at NoModification
		NoModification = None,
		// The first 16 bits in the order of Document.GetSelectedObjectsModifications' list (056 Document.cs), as
		// the callers' numbers read them: 060 AECManager.FoilCopyAndWallClipping.cs asks (Modifications)4 or 8 and the parent of
		// 12 for the objects that can be moved (MoveX, MoveY: the copies are moved in the plan, as the same filter
		// in 014 CopyStoryTool.CreateList), 060 WallElementTool.cs passes 28 (Move) to AddToggleOffsets, as
		// 060 ToolPlaceProfile.cs passes Move.
		Delete = 1 << 0,
		Copy = 1 << 1,
		MoveX = 1 << 2,
		MoveY = 1 << 3,
		MoveZ = 1 << 4,
		RotateX = 1 << 5,
		RotateY = 1 << 6,
		RotateZ = 1 << 7,
		MirrorByAxis = 1 << 8,
		MirrorByPlane = 1 << 9,
		Transform = 1 << 10,
		ChangeDrawingPriority = 1 << 11,
		AssignProperties = 1 << 12,
		MirrowX = 1 << 13,
		MirrowY = 1 << 14,
		RotateInViewPlane = 1 << 15,
		Resize = 1 << 16,
		Scale = 1 << 17,
		Stretch = 1 << 18,
		MoveVertex = 1 << 19,
		Twist = 1 << 20,
		Connect = 1 << 21,
		DeleteOnFoilChange = 1 << 22,
		ObjCenterLine = 1 << 23,
		Deserialize = 1 << 24,
		FromController = 1 << 25,
		MakeCalculatable = 1 << 26,
		Recalculate = 1 << 27,
		UpdateView = 1 << 28,
		DistributeX = 1 << 29,
		DistributeY = 1 << 30,
		StretchPropagate = 1 << 31,
		TranslateXY = MoveX | MoveY,
		// 060 RoofElementTool.UpdateToggleOffsets passes All ^ XY, which its comment calls all flags but the XY ones, so
		// that the offsets never move the element within the XY plane
		XY = TranslateXY,
		// 014 CopyStoryTool.CreateList takes the objects to copy with IsMutableBy(CopyPaste) || IsMutableBy(Duplicate)
		// and no GetMutationParent(CopyPaste | Duplicate); its copy 060 AECManager.CopyFoil (the same steps of the
		// story copy) asks (Modifications)4 || (Modifications)8 and the parent of 12
		CopyPaste = MoveX,
		Duplicate = MoveY,
		// 014 CopyBuildingTool.cs filters its objects to copy the same way with IsMutableBy(eTransform | ePaste) ||
		// IsMutableBy(eCreation | eDeletion) and the parent of all four (4, 8 and 12 in AECManager.FoilCopyAndWallClipping.cs)
		eTransform = MoveX,
		ePaste = MoveX,
		eCreation = MoveY,
		eDeletion = MoveY,
		// 014 MoveBuildingTool.CollectObjects, the same filter of the building's objects, asks IsMutableBy(MovedByPoints)
		// || IsMutableBy(MovedByVectors) and their parent of Move (4 and 8 with the parent of 12 in AECManager.FoilCopyAndWallClipping.cs)
		MovedByPoints = MoveX,
		MovedByVectors = MoveY,
		Move = MoveX | MoveY | MoveZ,
		Movable = Move,
		// 036 BaseDormerShape.GetMutationTool offers the dormer's move tool for Resize | Location, which
		// Document.cs asks as GetMutationTool(MoveX | MoveY | MoveZ)
		Location = Move,
		// 037 BarNcBaseElement.IsMutableBy's last test, Orientation | Position, is Move | TranslateXY | Rotate in
		// its copy 033 BarNcBaseElement.cs
		Position = Move,
		Rotate = RotateX | RotateY | RotateZ,
		Rotated = Rotate,
		all6 = Move | Rotate,
		// 036 FlatRoofElement.IsMutableBy refuses TransformationModifications, which its comment says stops the Move,
		// Rotate and Transform that the element overrides from being offered
		TransformationModifications = Move | Rotate | Transform,
		Orientation = Rotate | RotateInViewPlane,
		Mirror = MirrorByAxis | MirrorByPlane,
		// the mirror buttons: MirrorAble in 003 MDIParent.CategoryToolsAndHowButtons.cs, CanBeMirrored in its copy 075 MDIParent.CategoryToolsAndHowButtons.cs, read
		// from the list of Document.GetSelectedObjectsModifications, whose mirroring is MirrorByAxis | MirrorByPlane
		MirrorAble = Mirror,
		CanBeMirrored = Mirror,
		// the other buttons of 003 MDIParent.CategoryToolsAndHowButtons.cs UpdateModificationHowButtons read the same list (056 Document.cs
		// GetSelectedObjectsModifications sets only these bits): move (MoveSelection), rotate in the view plane and
		// about x/y/z (its comments), drawing priority, copy (MultiCopySelection), assign properties
		BasicModifyAble = Move,
		RotateViewPlaneAble = RotateInViewPlane,
		RotateXAble = RotateX,
		RotateYAble = RotateY,
		RotateZAble = RotateZ,
		PriorityAble = ChangeDrawingPriority,
		CopyAble = Copy,
		AssignPropertiesAble = AssignProperties,
		// CopySelectionPoint tests BasicModifyAble && DynamicCutPoint in 003 MDIParent.CategoryToolsAndHowButtons.cs where its copy
		// 002_BrivelinZenlaFen/src/MDIParent.CategoryToolsAndHowButtons.cs tests the move flag && the copy flag of MultiCopySelection
		DynamicCutPoint = CopyAble,
		// 060 Torvolio/CaltaRa/Elements/Wiring/BaseWire.cs IsMutableBy tests NON_GEOMETRIC where its copy
		// 060 Brivelin/CyAEC/Elements/Wiring/BaseWire.cs tests TransformMask (the same condition on the wire's ends)
		NON_GEOMETRIC = TransformMask,
		Resized = Resize,
		// the modifications that act across several objects at once (distributing them, a stretch that carries on
		// to the neighbours), and those that change an object's outline
		SharableModifications = DistributeX | DistributeY | StretchPropagate,
		// the modifications that change an object's size
		ResizeObjects = Resize | Scale | Stretch,
		Contour = MoveVertex | Stretch | StretchPropagate,
		TransformMask = Move | Rotate | RotateInViewPlane | Mirror | MirrowX | MirrowY | Transform | Scale,
		All = ~None,
		// 029 SolarPanelTool.cs passes AnyMod & ~(eModX | eModY), which its comment calls every modification except
		// the X and Y moves
		AnyMod = All,
		eModX = MoveX,
		eModY = MoveY,
		// 029 RoofWindowTool.cs passes Offsets to the cursor's AddToggleOffsets where its copy 051 RoofWindowTool.cs
		// passes AllModifications
		Offsets = All,
	}
}
