using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore
{
	/// <summary>
	/// The root of every object a document holds (walls, foils, measures, 2D graphics...). It knows its
	/// document, its foil and group, its selection state and its properties objects, keeps the objects it
	/// references, and tells them (<see cref="OnBaseObjectNotification"/>) and the document when it changes.
	/// Move/rotate/mirror/transform/resize only announce the change here: each kind of object changes its
	/// own geometry in its override and calls the base.
	/// </summary>
	[Serializable]
	public abstract class BaseObject : CyDialogObject, IBaseObject, ICloneable, IDeserializationCallback, ICustom2DRepProvider, IComparable, Groups.IGroupableBaseObject
	{
		#region static members

		/// <summary>
		/// Raised when a tool asks for the cursor to show; plug-ins answer with their own cursor.
		/// </summary>
		public static event CursorRequestEventHandler CursorRequest;

		/// <summary>
		/// Asks the subscribers of <see cref="CursorRequest"/> for a cursor.
		/// </summary>
		public static void FireCursorRequest(object source, CursorRequestEventArgs eventArgs)
		{
			if (CursorRequest != null)
			{
				CursorRequest(source, eventArgs);
			}
		}

		/// <summary>
		/// Brings an object file name read from a document into the form this program keeps it
		/// in: an absolute name that does not exist here (written by an older version or another
		/// installation) is made relative to the catalogue folder that holds the file, so that it
		/// is loaded from this installation's catalogue. Other names stay as they are.
		/// </summary>
		public static void ConvertToCaadOne(ref string fileName)
		{
			if (string.IsNullOrEmpty(fileName) || Torvolio.PrilaZo.IO.PathListItem.IsRelativePath(fileName) || System.IO.File.Exists(fileName))
			{
				return;
			}

			string relativeName = Torvolio.PrilaZo.IO.IOManager.IORegistry[Torvolio.PrilaZo.IO.CyFileType.Object].DefaultPaths.TryGetRelativePath(fileName);
			if (relativeName != null)
			{
				fileName = relativeName;
			}
		}

		#endregion

		#region fields

		[NonSerialized]
		protected Document objectDocument;
		protected internal Guid objectGuid;
		[NonSerialized]
		protected BFoil objectFoil;
		[NonSerialized]
		private BGroup group;
		[NonSerialized]
		protected bool objectSelected;
		protected int drawingPriority;
		/// <summary>
		/// The placement of the object; Move, Rotate, Mirror and Transform change it.
		/// </summary>
		protected Transform3D transformation;
		/// <summary>
		/// True while the object changes itself (notifications it causes are not answered again).
		/// </summary>
		[NonSerialized]
		protected bool updatingObject;
		[NonSerialized]
		private object tag;
		protected bool objectViewSpecific;
		private string name;
		private BaseObjectFlags objectFlags;
		protected BasePropertiesCollList objectProps;
		private BaseObjectCollList referencedObjects;
		[NonSerialized]
		private BaseObjectCollList referencingObjects;
		[NonSerialized]
		private bool disposed;
		[NonSerialized]
		protected bool objectHighlighted;
		/// <summary>
		/// The identity of the last foil the object was on (it finds the foil again when a removed
		/// object is inserted again).
		/// </summary>
		protected internal Guid objectFoilGuid;

		#endregion

		#region events

		/// <summary>
		/// Raised after the object changed (<see cref="FireBaseObjectModifiedEvent(BaseObjectEventDescription, object, bool)"/>).
		/// </summary>
		[field: NonSerialized]
		public event BaseObjectEventHandler BaseObjectModified;

		/// <summary>
		/// Raised before dialog data is applied to the object; a handler may cancel it.
		/// </summary>
		[field: NonSerialized]
		public event ApplyingDataCancelEventHandler ApplyingData;

		/// <summary>
		/// Raised after dialog data was applied to the object.
		/// </summary>
		[field: NonSerialized]
		public event AppliedDataEventHandler AppliedData;

		#endregion

		#region constructors

		protected BaseObject()
			: this((Document)null)
		{
		}

		protected BaseObject(Document doc)
		{
			this.objectDocument = doc;
			this.objectGuid = Guid.NewGuid();
			this.drawingPriority = DrawUtil.InitialDrawingPriority;
			this.transformation = new Transform3D();
			this.objectProps = new BasePropertiesCollList();
			this.objectProps.Parent = this;
			this.referencedObjects = new BaseObjectCollList();
			this.referencedObjects.IsUnique = true;
			this.referencingObjects = new BaseObjectCollList();
			this.referencingObjects.IsUnique = true;
		}

		/// <summary>
		/// The copy keeps the source's identity (the undo copy; Clone gives a new one) and gets no foil,
		/// group or selection; it shares the source's document and copies its properties objects.
		/// </summary>
		protected BaseObject(BaseObject source)
			: base(source)
		{
			this.objectDocument = source.objectDocument;
			this.objectGuid = source.objectGuid;
			this.drawingPriority = source.drawingPriority;
			this.transformation = new Transform3D(source.transformation);
			this.objectViewSpecific = source.objectViewSpecific;
			this.name = source.name;
			this.objectFlags = source.objectFlags;
			this.drawCustom = source.drawCustom;
			this.customDrawColor = source.customDrawColor;
			this.customFillColor = source.customFillColor;
			this.customFillStyle = source.customFillStyle;
			this.customHatchStyle = source.customHatchStyle;
			this.objectProps = new BasePropertiesCollList(source.objectProps.Count);
			foreach (BaseProperties props in source.objectProps)
			{
				this.objectProps.Add((BaseProperties)props.Clone());
			}
			this.objectProps.Parent = this;
			this.referencedObjects = new BaseObjectCollList(source.referencedObjects);
			this.referencingObjects = new BaseObjectCollList();
			this.referencingObjects.IsUnique = true;
		}

		protected BaseObject(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.objectGuid = (Guid)info.GetValue("ObjectGuid", typeof(Guid));
			this.drawingPriority = info.GetInt32("DrawingPriority");
			this.transformation = (Transform3D)info.GetValue("Transformation", typeof(Transform3D));
			this.objectViewSpecific = info.GetBoolean("IsViewSpecific");
			this.name = info.GetString("Name");
			this.objectFlags = (BaseObjectFlags)info.GetValue("ObjectFlags", typeof(BaseObjectFlags));
			this.objectProps = (BasePropertiesCollList)info.GetValue("Properties", typeof(BasePropertiesCollList));
			this.referencedObjects = (BaseObjectCollList)info.GetValue("ReferencedObjects", typeof(BaseObjectCollList));
			this.objectFoilGuid = (Guid)info.GetValue("ObjectFoilGuid", typeof(Guid));
			foreach (SerializationEntry entry in info)
			{
				switch (entry.Name)
				{
					case "DrawCustom": this.drawCustom = (bool)entry.Value; break;
					case "CustomDrawColor": this.customDrawColor = (Color)entry.Value; break;
					case "CustomFillColor": this.customFillColor = (Color)entry.Value; break;
					case "CustomFillStyle": this.customFillStyle = (FillStyle)entry.Value; break;
					case "CustomHatchStyle": this.customHatchStyle = (HatchStyle)entry.Value; break;
				}
			}
			this.referencingObjects = new BaseObjectCollList();
			this.referencingObjects.IsUnique = true;
			this.objectDocument = context.Context as Document;
		}

		#endregion

		#region properties

		public Guid ObjectGuid
		{
			get { return this.objectGuid; }
		}

		public virtual Document Document
		{
			get { return this.objectDocument; }
			set { this.objectDocument = value; }
		}

		/// <summary>
		/// The foil that holds the object; null for a foil of the document group and for free objects.
		/// </summary>
		public BFoil Foil
		{
			get { return this.objectFoil; }
			set
			{
				this.objectFoil = value;
				if (value != null)
				{
					this.objectFoilGuid = value.ObjectGuid;
				}
			}
		}

		/// <summary>
		/// The group the object belongs to, null outside any group.
		/// </summary>
		public BGroup Group
		{
			get { return this.group; }
			set { this.group = value; }
		}

		public virtual bool IsSelected
		{
			get { return this.objectSelected; }
			set { this.objectSelected = value; }
		}

		/// <summary>
		/// The order of drawing in 2D views: higher values are drawn later (on top).
		/// </summary>
		public virtual int DrawingPriority
		{
			get { return this.drawingPriority; }
			set { this.drawingPriority = value; }
		}

		public object Tag
		{
			get { return this.tag; }
			set { this.tag = value; }
		}

		/// <summary>
		/// True while the object is drawn highlighted (under the cursor, picked by a tool).
		/// </summary>
		public virtual bool IsHighlighted
		{
			get { return this.objectHighlighted; }
			set { this.objectHighlighted = value; }
		}

		/// <summary>
		/// Whether the object is written when the objects of a view are saved as a symbol.
		/// </summary>
		public virtual bool SaveToSymbolFile
		{
			get { return true; }
		}

		/// <summary>
		/// The placement of the object; the identity for objects without one.
		/// </summary>
		public virtual Transform3D Transformation
		{
			get { return this.transformation; }
		}

		/// <summary>
		/// True for objects that belong to one view only (e.g. a measure drawn in a section).
		/// </summary>
		public bool IsViewSpecific
		{
			get { return this.objectViewSpecific; }
			set { this.objectViewSpecific = value; }
		}

		public virtual string Name
		{
			get { return this.name ?? this.GetTypeName(TypeNameCase.Singular); }
			set { this.name = value; }
		}

		/// <summary>
		/// The name with the context that tells the object apart (a foil adds its building and story);
		/// the plain name by default.
		/// </summary>
		public virtual string NameExtended
		{
			get { return this.Name; }
		}

		/// <summary>
		/// True when the objects of other foils are left out of this object's intersections (a foil
		/// answers from its properties); false by default.
		/// </summary>
		public virtual bool IgnoreOtherFoils
		{
			get { return false; }
		}

		public BaseObjectFlags ObjectFlags
		{
			get { return this.objectFlags; }
			set { this.objectFlags = value; }
		}

		public int ObjectVersion
		{
			get { return this.objectVersion; }
			set { this.objectVersion = value; }
		}

		/// <summary>
		/// The properties objects (<see cref="BaseProperties"/>) that describe the object.
		/// </summary>
		public BasePropertiesCollList Properties
		{
			get { return this.objectProps; }
		}

		/// <summary>
		/// The objects this object depends on; it is told of their changes.
		/// </summary>
		public BaseObjectCollList ReferencedObjects
		{
			get { return BaseObjectCollList.ReadOnly(this.referencedObjects); }
		}

		/// <summary>
		/// The objects that depend on this object.
		/// </summary>
		public BaseObjectCollList ReferencingObjects
		{
			get { return BaseObjectCollList.ReadOnly(this.referencingObjects); }
		}

		protected bool IsDisposed
		{
			get { return this.disposed; }
		}

		#endregion

		#region references

		public bool HasReferenceTo(IBaseObject baseObject)
		{
			return baseObject != null && this.referencedObjects.Contains(baseObject);
		}

		public virtual void AddReferenceTo(BaseObject baseObject)
		{
			if (baseObject == null || baseObject == this || this.referencedObjects.Contains(baseObject))
			{
				return;
			}

			this.referencedObjects.Add(baseObject);
			if (!baseObject.referencingObjects.Contains(this))
			{
				baseObject.referencingObjects.Add(this);
			}
		}

		public virtual void RemoveReferenceTo(BaseObject baseObject)
		{
			if (baseObject == null)
			{
				return;
			}

			this.referencedObjects.Remove(baseObject);
			baseObject.referencingObjects.Remove(this);
		}

		/// <summary>
		/// Drops the reference to the object; with removeBackReference false the object keeps this
		/// object among its referencing objects (it still tells it of its changes).
		/// </summary>
		public virtual void RemoveReferenceTo(BaseObject baseObject, bool removeBackReference)
		{
			if (baseObject == null)
			{
				return;
			}

			this.referencedObjects.Remove(baseObject);
			if (removeBackReference)
			{
				baseObject.referencingObjects.Remove(this);
			}
		}

		/// <summary>
		/// Drops every reference from and to this object.
		/// </summary>
		public virtual void DetachReferences()
		{
			foreach (IBaseObject referenced in this.referencedObjects.ToArray())
			{
				BaseObject baseObject = referenced as BaseObject;
				if (baseObject != null)
				{
					baseObject.referencingObjects.Remove(this);
				}
			}
			this.referencedObjects.Clear();

			foreach (IBaseObject referencing in this.referencingObjects.ToArray())
			{
				BaseObject baseObject = referencing as BaseObject;
				if (baseObject != null)
				{
					baseObject.referencedObjects.Remove(this);
				}
			}
			this.referencingObjects.Clear();
		}

		/// <summary>
		/// Points the references to removingObject at insertingObject (used when an object is replaced).
		/// </summary>
		public virtual void ExChangeReference(BaseObject removingObject, BaseObject insertingObject)
		{
			if (this.HasReferenceTo(removingObject))
			{
				this.RemoveReferenceTo(removingObject);
				this.AddReferenceTo(insertingObject);
			}
		}

		/// <summary>
		/// Called after loading: the references read by guid are looked up in the document again.
		/// </summary>
		public virtual void OnReconstructReferences()
		{
			if (this.objectDocument == null)
			{
				return;
			}

			BaseObjectCollList loaded = this.referencedObjects;
			this.referencedObjects = new BaseObjectCollList();
			this.referencedObjects.IsUnique = true;
			foreach (IBaseObject referenced in loaded)
			{
				if (referenced == null)
				{
					continue;
				}

				BaseObject found = this.objectDocument.FindBaseObjectByGuid(referenced.ObjectGuid) as BaseObject;
				this.AddReferenceTo(found ?? referenced as BaseObject);
			}
		}

		public virtual void OnDeserializationFinished()
		{
			foreach (BaseProperties props in this.objectProps)
			{
				props.OnDeserializationFinished();
			}
		}

		/// <summary>
		/// Registers the object again with the objects it references (after an undo put it back).
		/// </summary>
		public virtual void ReAttachReferences()
		{
			foreach (IBaseObject referenced in this.referencedObjects)
			{
				BaseObject baseObject = referenced as BaseObject;
				if (baseObject != null && !baseObject.referencingObjects.Contains(this))
				{
					baseObject.referencingObjects.Add(this);
				}
			}
		}

		public virtual void OnDeserialization(object sender)
		{
			this.objectProps.Parent = this;
			if (this.referencingObjects == null)
			{
				this.referencingObjects = new BaseObjectCollList();
				this.referencingObjects.IsUnique = true;
			}
		}

		/// <summary>
		/// Gives the object a new identity (e.g. after pasting a copy).
		/// </summary>
		public virtual void UpdateObjectGuid()
		{
			this.objectGuid = Guid.NewGuid();
		}

		#endregion

		#region notification

		/// <summary>
		/// Tells the referencing objects, the subscribers of <see cref="BaseObjectModified"/> and the
		/// document that this object changed.
		/// </summary>
		public void FireBaseObjectModifiedEvent(BaseObjectEventDescription description, object data, bool reactive)
		{
			BaseObjectEventArgs eventArgs = new BaseObjectEventArgs(this, description, data, reactive);
			this.UpdateModified(eventArgs);
		}

		public void FireBaseObjectModifiedEvent(BaseObjectEventDescription description)
		{
			this.FireBaseObjectModifiedEvent(description, null, false);
		}

		public void FireBaseObjectModifiedEvent(BaseObjectEventDescription description, object data)
		{
			this.FireBaseObjectModifiedEvent(description, data, false);
		}

		/// <summary>
		/// Marks the foil modified and sends the event on. Overrides update their representation first.
		/// </summary>
		public virtual void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			if (this.objectFoil != null)
			{
				this.objectFoil.Modified = true;
			}

			foreach (IBaseObject referencing in this.referencingObjects.ToArray())
			{
				BaseObject baseObject = referencing as BaseObject;
				if (baseObject != null)
				{
					baseObject.OnBaseObjectNotification(eventArgs);
				}
			}

			if (this.BaseObjectModified != null)
			{
				this.BaseObjectModified(this, eventArgs);
			}

			if (this.objectDocument != null)
			{
				this.objectDocument.FireDocumentBaseObjectModifiedEvent(eventArgs);
			}
		}

		/// <summary>
		/// Tells that the object was changed from outside (replaced by undo, got a new material).
		/// </summary>
		public virtual void OnBaseObjectModified(BaseObjectEventArgs eventArgs)
		{
			this.UpdateModified(eventArgs);
		}

		/// <summary>
		/// Tells that a property of the object was changed (its text, a value of its dialog).
		/// </summary>
		public void FirePropertyChanged(BaseObjectEventArgs eventArgs)
		{
			this.UpdateModified(eventArgs);
		}

		/// <summary>
		/// Called when an object this object references has changed.
		/// </summary>
		protected virtual void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
		}

		/// <summary>
		/// Called for every object of the document when any object of it changed. An object that Undo
		/// replaces by its copy tells the objects referring to it that their reference is exchanged (they take
		/// the copy in its place).
		/// </summary>
		protected internal virtual void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs)
		{
			if (eventArgs.Description == BaseObjectEventDescription.ObjectUndoChanged && this.HasReferenceTo(eventArgs.Sender))
			{
				this.OnBaseObjectNotification(new BaseObjectEventArgs(eventArgs.Sender, BaseObjectEventDescription.ReferenceExchanged, eventArgs.Data));
			}
		}

		#endregion

		#region dialog data

		/// <summary>
		/// The dialog works on the object's properties objects (<see cref="Properties"/>): a deep copy
		/// of them, or a new list of the same objects; an object that fills the dialog data list
		/// itself (e.g. BViewPoint) works on that.
		/// </summary>
		public override IList GetDataFromObject(bool deepCopyDataObjects)
		{
			if (this.dataObjects.Count > 0)
			{
				return base.GetDataFromObject(deepCopyDataObjects);
			}
			if (deepCopyDataObjects)
			{
				return this.objectProps.Copy();
			}
			return (BasePropertiesCollList)this.objectProps.Clone();
		}

		/// <summary>
		/// Applies the data unless a subscriber of <see cref="ApplyingData"/> cancels, then fires
		/// <see cref="AppliedData"/>.
		/// </summary>
		public override bool ApplyDataToObject(IList modifiedDataObjects, CyDialogChangeEventArgs eventArgs)
		{
			ApplyingDataCancelEventArgs applyingArgs = new ApplyingDataCancelEventArgs(modifiedDataObjects, eventArgs);
			this.OnApplyingData(applyingArgs);
			if (applyingArgs.Cancel)
			{
				return false;
			}

			// The dialog data are the object's properties objects (GetDataFromObject), matched by position.
			bool result = this.dataObjects.Count > 0 ? base.ApplyDataToObject(modifiedDataObjects, eventArgs)
				: modifiedDataObjects != null && modifiedDataObjects.Count == this.objectProps.Count;
			for (int i = 0; result && this.dataObjects.Count == 0 && i < modifiedDataObjects.Count; i++)
			{
				if (modifiedDataObjects[i] != null && modifiedDataObjects[i].GetType() == this.objectProps[i].GetType())
					this.objectProps[i].CopyValuesFrom((CyDialogData)modifiedDataObjects[i]);
			}
			this.FireAppliedData(new AppliedDataEventArgs(modifiedDataObjects, eventArgs));
			return result;
		}

		public override bool ApplyDataToObject(CyDialogData modifiedData, CyDialogChangeEventArgs eventArgs)
		{
			ApplyingDataCancelEventArgs applyingArgs = new ApplyingDataCancelEventArgs(modifiedData, eventArgs);
			this.OnApplyingData(applyingArgs);
			if (applyingArgs.Cancel)
			{
				return false;
			}

			bool result = base.ApplyDataToObject(modifiedData, eventArgs);
			this.FireAppliedData(new AppliedDataEventArgs(modifiedData, eventArgs));
			return result;
		}

		protected virtual void OnApplyingData(ApplyingDataCancelEventArgs eventArgs)
		{
			if (this.ApplyingData != null)
			{
				this.ApplyingData(this, eventArgs);
			}
		}

		/// <summary>
		/// Runs <see cref="OnAppliedData"/>: the object takes the new data into its representation.
		/// </summary>
		public void FireAppliedData(AppliedDataEventArgs eventArgs)
		{
			this.OnAppliedData(eventArgs);
		}

		protected virtual void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			if (this.AppliedData != null)
			{
				this.AppliedData(this, eventArgs);
			}

			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Modified, eventArgs);
		}

		#endregion

		#region elements (overridden by the kinds of objects)

		/// <summary>
		/// The identity of the foil the object is (or was last) on.
		/// </summary>
		public Guid FoilGuid
		{
			get { return this.objectFoil != null ? this.objectFoil.ObjectGuid : this.objectFoilGuid; }
		}

		/// <summary>
		/// The identities of the objects this object references.
		/// </summary>
		public List<Guid> ReferencedGuids
		{
			get
			{
				List<Guid> guids = new List<Guid>(this.referencedObjects.Count);
				foreach (IBaseObject referenced in this.referencedObjects)
				{
					if (referenced != null)
					{
						guids.Add(referenced.ObjectGuid);
					}
				}
				return guids;
			}
		}

		/// <summary>
		/// Set on the copies made of the object and its children when it is cloned with them.
		/// </summary>
		[NonSerialized]
		private bool isCloned;

		public bool IsCloned
		{
			get { return this.isCloned; }
			set { this.isCloned = value; }
		}

		/// <summary>
		/// Set on the objects that are written as (members of) an object group.
		/// </summary>
		[NonSerialized]
		private bool saveAsGroup;

		public bool SaveAsGroup
		{
			get { return this.saveAsGroup; }
			set { this.saveAsGroup = value; }
		}

		/// <summary>
		/// The placed object group the object is a member of while the group stands in the
		/// document (set when the group's objects were read, cleared once it is dissolved).
		/// </summary>
		[NonSerialized]
		protected Groups.BBaseObjectGroup parentGroup;

		/// <summary>
		/// Whether the object is a member of a placed object group that is not dissolved yet.
		/// </summary>
		public bool IsGroupObject
		{
			get { return this.parentGroup != null; }
		}

		/// <summary>
		/// Whether the object is taken out of its group as a free object when the group is dissolved.
		/// </summary>
		public virtual bool Dissolve
		{
			get { return true; }
		}

		/// <summary>
		/// Called on each member after the objects of a group were read: the object now belongs
		/// to that group.
		/// </summary>
		public virtual void AfterGroupSerialization(Groups.BBaseObjectGroup parentGroup)
		{
			this.parentGroup = parentGroup;
		}

		/// <summary>
		/// Called on each member after the members of a group were inserted into the document.
		/// </summary>
		public virtual void AfterGroupsElementDocInserted()
		{
		}

		/// <summary>
		/// Called on each member while its group is dissolved. With move the object is taken from
		/// the placement its group was saved with into the placement of the placed group.
		/// </summary>
		public virtual void FinalizeGroupDissolving(bool move)
		{
			if (move && this.parentGroup != null && this.parentGroup.SavedGroup != null)
			{
				this.Transform(this.parentGroup.SavedGroup.Transformation.Inverse(), false);
				this.Transform(this.parentGroup.Transformation.Matrix, false);
			}
		}

		/// <summary>
		/// Called on each member after its group was dissolved: the object is free again.
		/// </summary>
		public virtual void AfterGroupDissolved()
		{
			this.parentGroup = null;
		}

		/// <summary>
		/// The copies that stand for the object in a group being saved: a copy of the object,
		/// marked to be written as a group member (objects with children add theirs).
		/// </summary>
		/// <param name="objects">The objects that are saved as the group.</param>
		public virtual List<Groups.IGroupableBaseObject> CloneChildWithChildren(List<Groups.IGroupableBaseObject> objects)
		{
			BaseObject clone = (BaseObject)this.Clone();
			clone.SaveAsGroup = true;
			return new List<Groups.IGroupableBaseObject> { clone };
		}

		/// <summary>
		/// Adds the objects that belong to the object (its children) to the members of a group.
		/// </summary>
		public virtual void GroupAddChildren(List<Groups.IGroupableBaseObject> elementList)
		{
		}

		/// <summary>
		/// Takes out of the list the objects that the object brings along itself (its children).
		/// </summary>
		public virtual void CheckListforChildren(List<Groups.IGroupableBaseObject> list)
		{
		}

		/// <summary>
		/// The text that names the object in lists (parts lists, quantities): its name, else the
		/// name of its kind.
		/// </summary>
		public virtual string ItemDescription
		{
			get { return string.IsNullOrEmpty(this.Name) ? this.GetTypeName(TypeNameCase.Singular) : this.Name; }
		}

		/// <summary>
		/// The flags the view managers are disabled with while the object is updated (they
		/// collect the updates and draw once at the end).
		/// </summary>
		public virtual ViewManEnableToggleFlags ViewManUpdateFlags
		{
			get { return ViewManEnableToggleFlags.AccumulateUpdates; }
		}

		/// <summary>
		/// Whether the object is hidden while it is a member of a group.
		/// </summary>
		public virtual bool HideInGroup
		{
			get { return false; }
		}

		/// <summary>
		/// Whether the scene node of the object was given back its previous state (undo of a change).
		/// </summary>
		public virtual bool VisuObjectReverted
		{
			get { return false; }
		}

		/// <summary>
		/// Whether mutators (objects cutting others) leave nothing of the object to show.
		/// </summary>
		public virtual bool IsInvisibleByMutator()
		{
			return false;
		}

		/// <summary>
		/// Whether mutators (objects cutting others) cut into the object, so that DoMutation has
		/// work to do.
		/// </summary>
		public virtual bool IsIntersectedByMutator()
		{
			return false;
		}

		/// <summary>
		/// The type the object is selected as (a part selects as its whole, e.g.).
		/// </summary>
		public virtual Type GetSelectableType()
		{
			return this.GetType();
		}

		/// <summary>
		/// Called when the object moved from one foil to another.
		/// </summary>
		public virtual void OnFoilChangedObject(BFoil sourceFoil, BFoil destinationFoil)
		{
		}

		/// <summary>
		/// Adds the object's reference points a tool can switch to for the modification; false when
		/// it has none.
		/// </summary>
		public virtual bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			return false;
		}

		/// <summary>
		/// Called with the reference point the tool switched to.
		/// </summary>
		public virtual void TransformToggleOffset(Vector3 toggleOffset)
		{
		}

		/// <summary>
		/// Lets the object change the options of a modification tool before it starts.
		/// </summary>
		public virtual void ModifyMutationOptions(Modifications modification, object options)
		{
		}

		/// <summary>
		/// Whether the tool buttons of the modification are offered although IsMutableBy refuses it.
		/// </summary>
		public virtual bool IgnoreMutableFlagForMutateToolButtons(Modifications modification)
		{
			return false;
		}

		/// <summary>
		/// Called after a transformation of the object is done (once, after all its steps).
		/// </summary>
		public virtual void FinalizeTransform()
		{
		}

		/// <summary>
		/// Carries out the pending mutation (cutting by mutators) of the object.
		/// </summary>
		public virtual void DoMutation()
		{
		}

		/// <summary>
		/// Stops the referenced object from telling this object of its changes; the reference itself
		/// stays (ReAttachReferenceTo takes it up again).
		/// </summary>
		public virtual void DetachReferenceTo(BaseObject baseObject)
		{
			if (baseObject != null)
			{
				baseObject.referencingObjects.Remove(this);
			}
		}

		/// <summary>
		/// Takes up the reference to the object again (after DetachReferenceTo, or after an undo).
		/// </summary>
		public virtual void ReAttachReferenceTo(BaseObject baseObject)
		{
			if (baseObject == null || baseObject == this)
			{
				return;
			}
			if (!this.referencedObjects.Contains(baseObject))
			{
				this.referencedObjects.Add(baseObject);
			}
			if (!baseObject.referencingObjects.Contains(this))
			{
				baseObject.referencingObjects.Add(this);
			}
		}

		/// <summary>
		/// Called on every object of the document after an undo or redo step.
		/// </summary>
		protected internal virtual void OnDocumentUndoRedo(Document sender, UndoRedo.UndoRedoData undoRedoData)
		{
		}

		/// <summary>
		/// Orders objects by their identity.
		/// </summary>
		public int CompareTo(object obj)
		{
			IBaseObject other = obj as IBaseObject;
			if (other == null)
			{
				return 1;
			}
			return this.objectGuid.CompareTo(other.ObjectGuid);
		}

		#endregion

		#region custom 2D representation

		private bool drawCustom;
		private Color customDrawColor = Color.Black;
		private Color customFillColor = Color.White;
		private FillStyle customFillStyle = FillStyle.None;
		private HatchStyle customHatchStyle = HatchStyle.Cross;

		public virtual bool AllowDrawCustom
		{
			get { return false; }
		}

		public bool DrawCustom
		{
			get { return this.drawCustom; }
			set { this.drawCustom = value; }
		}

		public Color CustomDrawColor
		{
			get { return this.customDrawColor; }
			set { this.customDrawColor = value; }
		}

		public Color CustomFillColor
		{
			get { return this.customFillColor; }
			set { this.customFillColor = value; }
		}

		public FillStyle CustomFillStyle
		{
			get { return this.customFillStyle; }
			set { this.customFillStyle = value; }
		}

		public HatchStyle CustomHatchStyle
		{
			get { return this.customHatchStyle; }
			set { this.customHatchStyle = value; }
		}

		public virtual List<HatchFillProperties> OrigFillProps
		{
			get { return new List<HatchFillProperties>(); }
		}

		public virtual LineProperties OrigLineProps
		{
			get { return LineProperties.Default; }
		}

		/// <summary>
		/// Gives copies of the line and fill in the object's custom colours when it is drawn custom.
		/// </summary>
		protected void CreateCustomDrawProps(ref LineProperties lineProps, ref HatchFillProperties fillProps)
		{
			if (!this.AllowDrawCustom || !this.drawCustom)
			{
				return;
			}
			if (lineProps != null)
			{
				lineProps = new LineProperties(lineProps);
				lineProps.LineColor = this.customDrawColor;
			}
			fillProps = fillProps != null ? new HatchFillProperties(fillProps) : new HatchFillProperties();
			fillProps.FillStyle = this.customFillStyle;
			fillProps.FillColor = this.customFillColor;
			fillProps.HatchStyle = this.customHatchStyle;
		}

		#endregion

		#region update bracket

		[NonSerialized]
		private bool updateEntryOpened;

		/// <summary>
		/// Starts a change of the object from its dialog: opens the undo entry (InitializeUpdateUndo)
		/// and disables the view managers. The result tells FinalizeUpdate to enable them again.
		/// </summary>
		public override bool InitializeUpdate()
		{
			if (this.objectDocument == null)
			{
				return false;
			}

			UndoRedo.UndoManager undoManager = this.objectDocument.DocUndoManager;
			bool entryOpen = undoManager != null && undoManager.CurrentEntry != null;
			this.InitializeUpdateUndo();
			// an override that opened an entry of its own (the roof's elements record their roof in it) has it
			// closed by FinalizeUpdate too
			this.updateEntryOpened |= !entryOpen && undoManager != null && undoManager.CurrentEntry != null;
			this.updatingObject = true;
			return this.objectDocument.DisableAllViewMans(this.ViewManUpdateFlags);
		}

		/// <summary>
		/// Opens a "changed" undo entry holding the object's present state, unless one is open.
		/// </summary>
		protected virtual void InitializeUpdateUndo()
		{
			UndoRedo.UndoManager undoManager = this.objectDocument.DocUndoManager;
			this.updateEntryOpened = false;
			if (undoManager != null && undoManager.CurrentEntry == null)
			{
				this.updateEntryOpened = undoManager.OpenEntry(UndoRedo.UndoManager.UndoType.Changed, this.GetTypeName(TypeNameCase.Singular));
				undoManager.AddElement(this);
			}
		}

		public override void FinalizeUpdate(bool initializeResult)
		{
			if (this.objectDocument == null)
			{
				return;
			}

			if (this.updateEntryOpened)
			{
				this.updateEntryOpened = false;
				this.objectDocument.DocUndoManager.CloseEntry();
			}

			this.updatingObject = false;
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectUpdated, null);

			if (initializeResult)
			{
				this.objectDocument.EnableAllViewMans(true);
			}
		}

		#endregion

		#region insert / remove

		public virtual void InitializeInsert(bool sendEvents)
		{
		}

		public void InitializeInsert()
		{
			this.InitializeInsert(true);
		}

		/// <summary>
		/// An object that Undo or Redo puts back tells the objects referring to it that it was inserted again
		/// (its wall takes a window back, a window comes back with its wall). A changed object's copy that Undo or
		/// Redo puts in its place was already told to them as exchanged for it (ReferenceExchanged).
		/// </summary>
		public virtual void FinalizeInsert(bool sendEvents)
		{
			if (sendEvents && this.objectDocument != null && this.objectDocument.DocUndoManager.IsReplaying
				&& this.objectDocument.DocUndoManager.CurrentEntry.TheType < UndoRedo.UndoManager.UndoType.Changed)
				this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Inserted);
		}

		public void FinalizeInsert()
		{
			this.FinalizeInsert(true);
		}

		/// <summary>
		/// Puts the object into the foil of the document (no undo entry, no events: its caller initializes and
		/// finalizes the insertion); it takes up its references again (Undo's copy of a window is told of its wall).
		/// </summary>
		public virtual void InsertToFoil(Document doc, BFoil foil)
		{
			if (doc != null)
			{
				doc.Insert(this, foil, Document.UndoMode.None, false, false);
				this.ReAttachReferences();
			}
		}

		/// <summary>
		/// Takes the object out of its foil in the document (no undo entry).
		/// </summary>
		public virtual void RemoveFromFoil(Document doc)
		{
			if (doc != null)
			{
				doc.Remove(this, Document.UndoMode.None);
			}
		}

		public virtual void InitializeRemove(bool sendEvents)
		{
		}

		public void InitializeRemove()
		{
			this.InitializeRemove(true);
		}

		/// <summary>
		/// Tells the object and the objects referring to it that it was removed (its wall lets a window go, a
		/// window goes with its wall) and deleted (a room's floor slab goes with it). Removed comes first: a child
		/// that goes with its parent stops the parent from hearing it go (AECElement), before the parent's own
		/// Deleted handler (a stair's for its hole) would take that for the child's deletion.
		/// </summary>
		public virtual void FinalizeRemove(bool sendEvents, BFoil foil)
		{
			if (sendEvents)
			{
				this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Removed);
				this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Deleted);
			}
		}

		public void FinalizeRemove(BFoil foil)
		{
			this.FinalizeRemove(true, foil);
		}

		/// <summary>
		/// Detaches the deleted object from the objects it refers to; its callers take it out of its foil
		/// themselves (Document.Remove), or dispose it with its document.
		/// </summary>
		public virtual void Delete(bool createUndoEntry)
		{
			this.DetachReferences();
		}

		/// <summary>
		/// Called on the copies before they are inserted; false drops the copy. origs[i] is the original of copies[i].
		/// A reference to a copied original goes to its copy (a window's copy to its wall's copy, whose moves it follows).
		/// </summary>
		public virtual bool PrepareForCopying(bool notifyDereferencedObjects, BaseObjectCollList origs, BaseObjectCollList copies)
		{
			this.ReferToCopies(origs, copies);
			return true;
		}

		public virtual bool PrepareForPasting(Document document, BFoil foil, BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects)
		{
			this.objectDocument = document;
			this.ReferToCopies(copyObjects, pasteObjects);
			return true;
		}

		private void ReferToCopies(BaseObjectCollList origs, BaseObjectCollList copies)
		{
			foreach (IBaseObject referenced in this.referencedObjects.ToArray())
			{
				int index = origs.IndexOf(referenced);
				if (index >= 0)
				{
					this.referencedObjects.Remove(referenced);
					this.AddReferenceTo(copies[index] as BaseObject);
				}
			}
		}

		public virtual void OnPastedObject(CopyObjectsEventArgs eventArgs)
		{
		}

		public virtual void GetUndoRedoObjects(BaseObjectCollList undoRedoObjects)
		{
			if (!undoRedoObjects.Contains(this))
			{
				undoRedoObjects.Add(this);
			}
		}

		#endregion

		#region representation

		public virtual void Insert2DRep(ViewMan2D viewMan)
		{
		}

		public virtual void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// Takes the object's representation out of the view manager (see ViewMan.RemoveBaseObject).
		/// </summary>
		public virtual void RemoveRepresentation(ViewMan viewMan, bool updateOnly)
		{
			if (viewMan != null)
			{
				viewMan.RemoveBaseObject(this, updateOnly);
			}
		}

		public virtual void Select(ViewMan viewMan)
		{
		}

		public virtual void Deselect(ViewMan viewMan)
		{
		}

		/// <summary>
		/// The outline of the object in a 2D view (view manager coordinates): the chain of the lines
		/// the view shows of it (without its selection handles), closed when it ends where it began; the box around
		/// them when they form no one chain (a window's symbol in its wall); null when the view shows no lines of it.
		/// </summary>
		public virtual Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (viewMan == null || !viewMan.ObjectV2DDictionary.ContainsKey(this))
			{
				return null;
			}

			Poly2 outline = new Poly2();
			BBox2 box = new BBox2();
			bool chain = true;
			foreach (V2D.V2DObject v2dObject in viewMan.ObjectV2DDictionary[this])
			{
				// the handles and marks shown while the object is selected are no part of it
				if (v2dObject is V2D.V2DDragPoint || v2dObject.DrawSelectedOnly)
				{
					continue;
				}
				// hidden objects give no lines (null)
				foreach (Line2 line in v2dObject.GetLines() ?? new Line2List())
				{
					box.AddPoint(line.p1);
					box.AddPoint(line.p2);
					if (outline.Points.Count == 0)
					{
						outline.Points.Add(new Vector2(line.p1));
					}
					else if (!outline.Points[outline.Points.Count - 1].GetDistanceTo(line.p1).NearZero())
					{
						chain = false;
					}
					outline.Points.Add(new Vector2(line.p2));
				}
			}

			if (!chain)
			{
				return box.CreatePolygon();
			}
			if (outline.Points.Count < 2)
			{
				return null;
			}
			if (outline.Points.Count > 3 && outline.Points[0].GetDistanceTo(outline.Points[outline.Points.Count - 1]).NearZero())
			{
				outline.Points.RemoveAt(outline.Points.Count - 1);
				outline.Closed = true;
			}
			return outline;
		}

		public virtual ISceneNode GetVisualizationObject()
		{
			return null;
		}

		public virtual DragPointList GetDragPoints(DragPoint.eType type)
		{
			return new DragPointList();
		}

		/// <summary>
		/// The tooltip of the object: its own text and the foil it lies on (lines broken with &lt;br/&gt;).
		/// </summary>
		public virtual ObjectToolTipInfo GetToolTipInfo()
		{
			ObjectToolTipInfo info = new ObjectToolTipInfo();
			info.ToolTipText = this.objectFoil != null ? this.GetToolTipInfoObjectText() + ",<br/>" + this.objectFoil.NameExtended : this.GetToolTipInfoObjectText();
			return info;
		}

		/// <summary>
		/// A tooltip of the object for the point of the view; null for the object's plain tooltip.
		/// </summary>
		public virtual ObjectToolTipInfo GetToolTipInfoCustomize(System.Drawing.Point point, ViewMapGeo viewMap)
		{
			return null;
		}

		/// <summary>
		/// Whether the object is drawn pale in the view map (it lies on another foil than the active one).
		/// </summary>
		public virtual bool IsPale(IViewMap viewMap)
		{
			return false;
		}

		/// <summary>
		/// Sets the drawing priority and lets the view manager draw the object in its new order.
		/// </summary>
		public virtual void ChangeDrawingPriority(ViewMan viewMan, int priority)
		{
			if (viewMan != null)
			{
				viewMan.ChangeBaseObjectDrawingPriority(this, priority);
			}
			this.DrawingPriority = priority;
		}

		public virtual string GetToolTipInfoObjectText()
		{
			return this.GetTypeName(TypeNameCase.Singular);
		}

		#endregion

		#region mutation

		/// <summary>
		/// Whether the object allows the change; the base allows all.
		/// </summary>
		public virtual bool IsMutableBy(Modifications modification)
		{
			return true;
		}

		/// <summary>
		/// Where the object stands (its transformation's translation): the point a move of it starts from, which its
		/// constraints keep in place (e.g. a window on its wall line), and whose height the dropped objects replace
		/// (060 BMeshObject.GetMutationOrigin).
		/// </summary>
		public virtual Vector3 GetMutationOrigin(Modifications modification)
		{
			return this.transformation.ExtractTranslate();
		}

		public virtual ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
		{
			return null;
		}

		public virtual Tool GetMutationTool(Modifications modification)
		{
			return null;
		}

		public virtual Cursors.Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
		{
			return null;
		}

		public virtual BaseObject GetMutationParent(Modifications modification)
		{
			return null;
		}

		public virtual void Move(Vector3 translation, bool createUndoEntry)
		{
			this.transformation.Move(translation);
			// Moved with the translation is what the referencing objects read (e.g. a wall's window
			// follows it, 060 AECElement.OnBaseObjectNotification).
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Moved, translation);
		}

		public virtual void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			this.transformation.Rotate(center, axis, angle);
			// Rotated and Mirrored with their data, as the referencing objects read them (AECElement).
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Rotated, new BaseObjectEventDataRotated(center, axis, angle));
		}

		public virtual void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			this.transformation.Mirror(center, axis);
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Mirrored, new BaseObjectEventDataMirrored(center, axis));
		}

		public virtual void Mirror(Plane plane, bool createUndoEntry)
		{
			this.transformation.Mirror(plane);
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectMirrored, plane);
		}

		public virtual void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			this.transformation.Transform(matrix);
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectTransformed, matrix);
		}

		public virtual void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
		{
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.ObjectResized, resizeData);
		}

		public virtual void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			this.FireBaseObjectModifiedEvent(BaseObjectEventDescription.Reshaped, reshapeData);
		}

		#endregion

		#region cloning / serialization

		/// <summary>
		/// A copy made by the type's copy constructor (TypeName(TypeName source)), with a new identity.
		/// </summary>
		public virtual object Clone()
		{
			ConstructorInfo copyConstructor = this.GetType().GetConstructor(
				BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new Type[] { this.GetType() }, null);
			if (copyConstructor == null)
			{
				throw new NotSupportedException(this.GetType().FullName + " has no copy constructor.");
			}
			BaseObject clone = (BaseObject)copyConstructor.Invoke(new object[] { this });
			clone.objectGuid = Guid.NewGuid();
			return clone;
		}

		/// <summary>
		/// The copy that an undo entry keeps; it keeps the identity of the object.
		/// </summary>
		public virtual object CloneUndo()
		{
			BaseObject clone = (BaseObject)this.Clone();
			clone.objectGuid = this.objectGuid;
			return clone;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("ObjectGuid", this.objectGuid);
			info.AddValue("DrawingPriority", this.drawingPriority);
			info.AddValue("Transformation", this.transformation);
			info.AddValue("IsViewSpecific", this.objectViewSpecific);
			info.AddValue("Name", this.name);
			info.AddValue("ObjectFlags", this.objectFlags);
			info.AddValue("Properties", this.objectProps);
			info.AddValue("ReferencedObjects", this.referencedObjects);
			info.AddValue("ObjectFoilGuid", this.objectFoilGuid);
			info.AddValue("DrawCustom", this.drawCustom);
			info.AddValue("CustomDrawColor", this.customDrawColor);
			info.AddValue("CustomFillColor", this.customFillColor);
			info.AddValue("CustomFillStyle", this.customFillStyle);
			info.AddValue("CustomHatchStyle", this.customHatchStyle);
		}

		protected override void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				this.disposed = true;
			}
			base.Dispose(disposing);
		}

		#endregion
	}
}
