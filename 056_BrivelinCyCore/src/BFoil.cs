using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A foil: a named layer of a document on its own working plane that holds the objects drawn
	/// on it. Changes to several of its objects are bracketed by Initialize*/Finalize* calls: the
	/// first disables the view managers, the second lets the objects finish, adds them to the open
	/// undo entry, sends the events and enables the view managers again.
	/// </summary>
	[Serializable]
	public class BFoil : BGroup
	{
		private string foilName;
		private WorkingPlane workingPlane;
		private bool isSelectable;
		[NonSerialized]
		private bool modified;
		/// <summary>
		/// The chunks of the foil's objects that could not be read on loading; kept (and saved
		/// again) so that they are not lost. Null while there is none.
		/// </summary>
		internal FileChunkList objectBlackBox;
		private BFoilProps foilProps = new BFoilProps();

		public BFoil(Document doc, string name, WorkingPlane workingPlane)
			: this(doc, name, workingPlane, true)
		{
		}

		public BFoil(Document doc, string name, WorkingPlane workingPlane, bool selectable)
			: base(doc)
		{
			this.foilName = name;
			this.workingPlane = workingPlane ?? new WorkingPlane(name);
			this.isSelectable = selectable;
		}

		/// <summary>
		/// The copy holds the objects of the source (Undo's copy of a renamed foil keeps them).
		/// </summary>
		public BFoil(BFoil source)
			: base(source)
		{
			this.baseObjectList.AddRange(source.baseObjectList);
			this.foilName = source.foilName;
			this.workingPlane = new WorkingPlane(source.workingPlane);
			this.isSelectable = source.isSelectable;
			this.foilProps.LevelAboveSea = source.foilProps.LevelAboveSea;
		}

		protected BFoil(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.foilName = info.GetString("FoilName");
			this.workingPlane = (WorkingPlane)info.GetValue("WorkingPlane", typeof(WorkingPlane));
			this.isSelectable = info.GetBoolean("IsSelectable");
			this.objectBlackBox = (FileChunkList)info.GetValue("ObjectBlackBox", typeof(FileChunkList));
			this.foilProps.LevelAboveSea = info.GetDouble("LevelAboveSea");
		}

		#region properties

		public override string Name
		{
			get { return this.foilName; }
			set { this.foilName = value; }
		}

		/// <summary>
		/// The foil's own settings (its level above sea).
		/// </summary>
		public BFoilProps FoilProps
		{
			get { return this.foilProps; }
		}

		public WorkingPlane WorkingPlane
		{
			get { return this.workingPlane; }
			set { this.workingPlane = value; }
		}

		/// <summary>
		/// False for internal foils whose objects the user can't pick.
		/// </summary>
		public bool IsSelectable
		{
			get { return this.isSelectable; }
			set { this.isSelectable = value; }
		}

		/// <summary>
		/// Set when an object of the foil changed since the foil was last saved.
		/// </summary>
		public bool Modified
		{
			get { return this.modified; }
			set
			{
				this.modified = value;
				if (value && this.Document != null)
				{
					this.Document.SetDirtyFlag(true);
				}
			}
		}

		/// <summary>
		/// The chunks of the foil's objects that could not be read on loading (null while there is none).
		/// </summary>
		public FileChunkList ObjectBlackBox
		{
			get { return this.objectBlackBox; }
		}

		#endregion

		/// <summary>
		/// Raised once the references of all objects of the loaded document are rebuilt.
		/// </summary>
		public event EventHandler ReconstructedReferences;

		internal void FireReconstructedReferencesEvent(EventArgs eventArgs)
		{
			EventHandler handler = this.ReconstructedReferences;
			if (handler != null)
			{
				handler(this, eventArgs);
			}
		}

		#region methods

		/// <summary>
		/// Makes the foil the active foil (the one new objects go into) of every view of its
		/// document, then lets the foil know that it was activated.
		/// </summary>
		public void SetActive()
		{
			if (this.Document == null)
			{
				return;
			}
			foreach (IView view in this.Document.Views)
			{
				if (view != null && view.ViewMap != null)
				{
					view.ViewMap.ActiveFoil = this;
				}
			}
			this.OnActivation();
		}

		public override void AddBaseObject(BaseObject baseObject)
		{
			base.AddBaseObject(baseObject);
			baseObject.Foil = this;
			if (baseObject.Document == null)
			{
				baseObject.Document = this.Document;
			}
		}

		/// <summary>
		/// Undo's copy of a foil, put back into the document, is the foil of its objects again.
		/// </summary>
		public override void ReAttachReferences()
		{
			base.ReAttachReferences();
			foreach (IBaseObject member in this.BaseObjectList)
			{
				((BaseObject)member).Foil = this;
			}
		}

		/// <summary>
		/// A foil taken out of the views takes its objects with it (a deleted layer's walls leave the plan)...
		/// </summary>
		public override void RemoveRepresentation(ViewMan viewMan, bool updateOnly)
		{
			base.RemoveRepresentation(viewMan, updateOnly);
			foreach (IBaseObject member in this.BaseObjectList)
			{
				((BaseObject)member).RemoveRepresentation(viewMan, updateOnly);
			}
		}

		/// <summary>
		/// ...and brings them back when it is put back (Undo of the deletion).
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			base.Insert2DRep(viewMan);
			foreach (IBaseObject member in this.BaseObjectList)
			{
				viewMan.InsertRepresentation((BaseObject)member);
			}
		}

		public override void RemoveBaseObject(BaseObject baseObject)
		{
			base.RemoveBaseObject(baseObject);
			if (baseObject.Foil == this)
			{
				baseObject.Foil = null;
			}
		}

		/// <summary>
		/// The height at which an object dropped at (x, y) stands: the foil's level.
		/// </summary>
		public virtual double GetDropLevel(double x, double y, bool bottom)
		{
			return this.workingPlane.PlanePoint.z;
		}

		public virtual double GetDropLevel(double x, double y)
		{
			return this.GetDropLevel(x, y, true);
		}

		/// <summary>
		/// Called when the foil becomes the active foil.
		/// </summary>
		public virtual void OnActivation()
		{
		}

		/// <summary>
		/// Called when a custom view was created for this foil.
		/// </summary>
		public virtual void OnCustomViewCreation(IView view)
		{
		}

		public override void OnDeserialization(object sender)
		{
			base.OnDeserialization(sender);
			foreach (IBaseObject member in this.BaseObjectList)
			{
				BaseObject baseObject = member as BaseObject;
				if (baseObject != null)
				{
					baseObject.Foil = this;
				}
			}
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			return nameCase == TypeNameCase.Plural ? ResourceHelper.GetString("BFoil.Plural") : ResourceHelper.GetString("BFoil.Singular");
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("FoilName", this.foilName);
			info.AddValue("WorkingPlane", this.workingPlane);
			info.AddValue("IsSelectable", this.isSelectable);
			info.AddValue("ObjectBlackBox", this.objectBlackBox);
			info.AddValue("LevelAboveSea", this.foilProps.LevelAboveSea);
		}

		/// <summary>
		/// Marks the bounds of the scene nodes of the objects passed (of all the foil's objects when
		/// null) as to be computed again.
		/// </summary>
		public void InvalidateBoundaries(BaseObjectCollList objects)
		{
			foreach (IBaseObject member in objects ?? this.BaseObjectList)
			{
				BaseObject baseObject = member as BaseObject;
				// An element whose scene node is not made yet has no bounds to mark (its node is made when first asked for).
				BConstructionalElement element = member as BConstructionalElement;
				if (element != null && !element.HasVisualizationObject)
					continue;
				ISceneNode node = baseObject != null ? baseObject.GetVisualizationObject() : null;
				if (node != null)
				{
					node.InvalidateBounds(true);
				}
			}
		}

		#endregion

		#region update brackets

		/// <summary>
		/// Disables the document's view managers (collecting the updates) and remembers whether it did.
		/// </summary>
		protected FoilUpdateResult BeginUpdate(BaseObjectCollList objects)
		{
			bool disabled = this.Document != null && this.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
			return new FoilUpdateResult(disabled, objects != null ? objects.Count : 0);
		}

		/// <summary>
		/// Enables the view managers again if the matching Initialize* call disabled them.
		/// </summary>
		protected void EndUpdate(FoilUpdateResult initializeResult)
		{
			this.Modified = true;
			if (initializeResult != null && initializeResult.EnableAllViewMans && this.Document != null)
			{
				this.Document.EnableAllViewMans(true);
			}
		}

		public virtual FoilUpdateResult InitializeInsert(BaseObjectCollList objects)
		{
			return this.BeginUpdate(objects);
		}

		/// <summary>
		/// Lets each inserted object finish, adds it to the open undo entry (CreateItem) and tells
		/// the document.
		/// </summary>
		public virtual void FinalizeInsert(BaseObjectCollList objects, Document.UndoMode undoMode, FoilUpdateResult initializeResult)
		{
			foreach (IBaseObject item in objects)
			{
				BaseObject baseObject = item as BaseObject;
				if (baseObject == null)
				{
					continue;
				}

				baseObject.FinalizeInsert(true);
				if (Document.CreatesItem(undoMode) && this.Document != null && this.Document.DocUndoManager.CurrentEntry != null)
				{
					this.Document.DocUndoManager.AddElement(baseObject);
				}

				baseObject.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectDocInserted, this.Document);
			}

			this.EndUpdate(initializeResult);
		}

		public virtual FoilUpdateResult InitializeRemove(BaseObjectCollList objects, Document.UndoMode undoMode)
		{
			// The objects of this foil go into the document's open undo entry (deleted), as they do
			// for a transformation.
			if (Document.CreatesItem(undoMode) && this.Document != null && this.Document.DocUndoManager.CurrentEntry != null)
			{
				foreach (IBaseObject item in objects)
				{
					if (item is BaseObject baseObject && baseObject.Foil == this)
					{
						this.Document.DocUndoManager.AddElement(baseObject);
					}
				}
			}
			return this.BeginUpdate(objects);
		}

		public virtual void FinalizeRemove(BaseObjectCollList objects, FoilUpdateResult initializeResult)
		{
			foreach (IBaseObject item in objects)
			{
				BaseObject baseObject = item as BaseObject;
				if (baseObject != null)
				{
					// the objects of this foil leave its views and its list (Document.Remove hands them here)
					if (baseObject.Foil == this && this.BaseObjectList.Contains(baseObject))
					{
						this.Document?.ViewManRemove(baseObject, false);
						this.RemoveBaseObject(baseObject);
					}
					baseObject.FinalizeRemove(true, this);
				}
			}

			this.EndUpdate(initializeResult);
		}

		public virtual FoilUpdateResult InitializeTransform(BaseObjectCollList objects, Document.UndoMode undoMode)
		{
			// The objects of this foil go into the document's open undo entry (moved, rotated,
			// mirrored...), which keeps them by guid; the entry's data holds the change itself.
			if (Document.CreatesItem(undoMode) && this.Document != null && this.Document.DocUndoManager.CurrentEntry != null)
			{
				foreach (IBaseObject item in objects)
				{
					BaseObject baseObject = item as BaseObject;
					if (baseObject != null && baseObject.Foil == this)
					{
						this.Document.DocUndoManager.AddElement(baseObject);
					}
				}
			}
			return this.BeginUpdate(objects);
		}

		/// <summary>
		/// Tells each transformed object of this foil (eventDescription with eventData) and enables the views.
		/// </summary>
		public virtual void FinalizeTransform(BaseObjectCollList objects, BaseObjectEventDescription eventDescription, object eventData, FoilUpdateResult initializeResult)
		{
			foreach (IBaseObject item in objects)
			{
				BaseObject baseObject = item as BaseObject;
				if (baseObject != null && baseObject.Foil == this)
				{
					// The views show the object where it is now: its representation is built anew.
					if (this.Document != null)
					{
						this.Document.ViewManRemove(baseObject);
						this.Document.ViewManInsert(baseObject);
					}
					baseObject.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectFinalizedTransform, eventData);
				}
			}

			this.EndUpdate(initializeResult);
		}

		public virtual FoilUpdateResult InitializeResize(BaseObjectCollList objects, Document.UndoMode undoMode)
		{
			return this.InitializeTransform(objects, undoMode);
		}

		public virtual void FinalizeResize(BaseObjectCollList objects, BaseObjectEventDescription eventDescription, object eventData, FoilUpdateResult initializeResult)
		{
			this.FinalizeTransform(objects, eventDescription, eventData, initializeResult);
		}

		public virtual FoilUpdateResult InitializeReshape(BaseObjectCollList objects, Document.UndoMode undoMode)
		{
			return this.InitializeTransform(objects, undoMode);
		}

		public virtual void FinalizeReshape(BaseObjectCollList objects, BaseObjectEventDescription eventDescription, object eventData, FoilUpdateResult initializeResult)
		{
			this.FinalizeTransform(objects, eventDescription, eventData, initializeResult);
		}

		public virtual FoilUpdateResult InitializeUpdate(BaseObjectCollList objects, string undoText, bool addUndoTypeText)
		{
			return this.BeginUpdate(objects);
		}

		/// <summary>
		/// A foil that its document does not hold yet, neither in a foil nor in the document group (a new foil on its
		/// dialog before it is inserted), records no change: its insertion is the undo step that takes it out again.
		/// </summary>
		protected override void InitializeUpdateUndo()
		{
			if (this.Foil != null || this.Document.DocumentGroup.BaseObjectList.Contains(this))
			{
				base.InitializeUpdateUndo();
			}
		}

		public virtual void FinalizeUpdate(BaseObjectCollList objects, FoilUpdateResult initializeResult)
		{
			foreach (IBaseObject item in objects)
			{
				BaseObject baseObject = item as BaseObject;
				if (baseObject != null && baseObject.Foil == this)
				{
					baseObject.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectFinalizedUpdate, null);
				}
			}

			this.EndUpdate(initializeResult);
		}

		public virtual FoilUpdateResult InitializeUndoReplaceObjects()
		{
			return this.BeginUpdate(this.BaseObjectList);
		}

		public virtual void FinalizeUndoReplaceObjects(FoilUpdateResult initializeResult)
		{
			this.EndUpdate(initializeResult);
		}

		public virtual FoilUpdateResult InitializeMutationUpdate(BaseObjectCollList objects)
		{
			return this.BeginUpdate(objects);
		}

		public virtual void FinalizeMutationUpdate(BaseObjectCollList objects, FoilUpdateResult initializeResult)
		{
			this.FinalizeUpdate(objects, initializeResult);
		}

		#endregion
	}
}
