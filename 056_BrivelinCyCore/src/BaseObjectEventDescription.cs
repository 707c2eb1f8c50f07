namespace Torvolio.CyCore
{
	/// <summary>
	/// What happened to a base object (<see cref="BaseObjectEventArgs.Description"/>).
	/// </summary>
	public enum BaseObjectEventDescription
	{
		None,
		Created,
		Added,
		Inserted,
		Removed,
		Deleted,
		DeletedObjectAfter,
		Changed,
		Modified,
		Moved,
		Rotated,
		Mirrored,
		Scaled,
		Transformed,
		Reshaped,
		GeometryChanged,
		MaterialUpdated,
		ChildElementModified,
		BelongingElementRemoved,
		ASSOCIATED_CHANGED,
		ObjectChanged,
		ObjectUpdated,
		ObjectDeleted,
		ObjectDocInserted,
		ObjectDocRemoved,
		ObjectUndoInserted,
		ObjectUndoRemoved,
		ObjectUndoChanged,
		ObjectMoved,
		ObjectRotated,
		ObjectMirrored,
		ObjectResized,
		ObjectTransformed,
		ObjectFinalizedTransform,
		ObjectFinalizedUpdate,
		ObjectMaterialDropped,
		ObjectUndoMaterialDropped,
		/// <summary>Mutator targets are rebuilt because a mutator cut them.</summary>
		Mutate,
		/// <summary>Mutator targets are updated because a property of their mutator changed.</summary>
		AutoUpdateProperty,
		MergedFrom,
		IsBeingCopied,
		/// <summary>The object's editable state changed.</summary>
		Editable,
		ReadyForSave,
		ReadyForSaveAs,
		/// <summary>The document explorer's building and story handling (no built file raises it; the callers
		/// that insert a building list it in its environment themselves).</summary>
		ObjectAdded,
		// The handlers and raisers name these; each has its own value.
		AddObject, AddedChild, AddedToObject, All, Append, BaseObjectCalculateMesh, BaseObjectCreated,
		BaseObjectMeshVersionChanged, BaseObjectParameterChanged, BaseObjectPositionChanged, BaseObjectRefChanged,
		BelongingElementInserted, BoeDetachingReferenceWithDestry, BoeReferencedObjectModified, BoeTransformationChanged,
		CSChanged, ChangeState, ChildChanged, ChildElementAttached, ChildElementDetached, ChildElementVisibilityChanged,
		ChildElementVisuPropsChanged, ChildModified, ClassificationChanged, ColorChanged, Crease, CreatedForUndo, Cut,
		DATA__APPLIED, DATA__REAPPLIED, DataChanged, DataModified, Delete, DeleteObject, DeletedForUndo, Deserialized,
		DocumentAdd, DocumentRemove, DroppedOnCanvas, DroppedOnSceneAll, ElementCopy, ElementMove, ElementPlace,
		ElementReferenceChanged, ElementRotate, ElementTransform, ElementTransformed, Erased, ExchangedReference,
		ExportForce, ExtOperationLevelChange, FillColorChanged, Free, General, GeoPropModified, GeoPropModifiedReactive,
		Geometry, Insert, Inserting, LayerChanged, MOTION, MOTION__FINISHED, Mask, Material, MaterialChanged,
		MaterialModified, ModificationCompleted, ModifiedOtherData, ModifiedPropertyReactive, ModifyElementMove,
		ModifyElementScale, Move, Msg_AlignCutOut, Msg_AlignWall, Mutation, NewlyInserted, NoNotifiation,
		ObjectAddedToJoint, ObjectCopy, ObjectDeleting, ObjectMove, ObjectRemoved, OnDelete, OwnerChanged, ParentChanged,
		ParentGroupChanged, PropReferenceModify, Properties, PropertiesApplyingData, PropertiesChanged, PropertyChanged,
		PropertyValueChanged, PropsChanged, REPLACE_SOLIDS, ReferenceAdded, ReferenceExchanged, Remove, RemovedChild,
		Removing, Replaced, Reshape, Restored, Rotate, Rotation, SECTION_VIEWS, Selected, Stretched, StructureChanged,
		SurfacesModified, Taken, Transferred, TransformEnd, TransformedChildren, TransformedWire, Translation,
		Undeterminded, UndoRedoNodeCreated, Undone, Unselected, Unspecified, Updated, UpdatedClipping,
		VISUALIZATION_CHANGED, Value, ValuesChanged, VisibilityChanged, ZLengthChanged, ZMaterialChanged, ZPositionChanged,
		eChildCalculatedByParent, eMatMatChanged, ePropertyChanged, eRebuild, obedLevel, obedModified,
		obedReorderedChildrenAdded, obedReorderedChildrenRemoved, obedUndoAdd, obedUndoDelete,
		/// <summary>A wire's source follows its wire: the same statement of 060's Brivelin twin
		/// (Brivelin/CyAEC/Elements/Wiring/BaseWire.cs, UpdateModified) tests Reshaped.</summary>
		OBJECT_MOVED = Reshaped,
		/// <summary>A roof panel follows its parent: the same branch of 060's Brivelin twin
		/// (Brivelin/CyAEC/Elements/BaseRoofPanel.cs, parent switch) is the case Moved.</summary>
		ChildBorn = Moved,
	}
}
