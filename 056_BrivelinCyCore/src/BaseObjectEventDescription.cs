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
	}
}
