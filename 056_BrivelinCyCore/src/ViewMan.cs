using System;
using System.Runtime.Serialization;
using Torvolio.CyCore.Collections;

namespace Torvolio.CyCore
{
	/// <summary>
	/// A view manager: one representation of a document (the 2D plan, the 3D scene...) shown in
	/// the views of its view maps. The document tells each view manager of inserted, removed and
	/// (de)selected objects; the view manager builds or drops their representation and updates its
	/// views. Only its identity is saved; the view maps belong to open windows.
	/// </summary>
	[Serializable]
	public abstract class ViewMan : ViewMapCollList, ISerializable, IDeserializationCallback
	{
		[NonSerialized]
		protected Document document;
		protected Guid viewManGuid;
		[NonSerialized]
		protected Visibility viewVisibilities = new Visibility();

		protected ViewMan(Document doc)
		{
			this.document = doc;
			this.viewManGuid = Guid.NewGuid();
			this.IsUnique = true;
		}

		/// <summary>
		/// The copy shows the same document under the same identity, without view maps.
		/// </summary>
		protected ViewMan(ViewMan source)
		{
			this.document = source.document;
			this.viewManGuid = source.viewManGuid;
			this.ViewManKey = source.ViewManKey;
			this.IsUnique = true;
		}

		protected ViewMan(SerializationInfo info, StreamingContext context)
		{
			this.viewManGuid = (Guid)info.GetValue("ViewManGuid", typeof(Guid));
			this.ViewManKey = (Guid)info.GetValue("ViewManKey", typeof(Guid));
			this.IsUnique = true;
		}

		/// <summary>
		/// The flags an element passes to Document.DisableAllViewMans while it inserts or rebuilds
		/// objects: the view managers collect the updates and redraw once when enabled again.
		/// </summary>
		public const ViewManEnableToggleFlags DefaultViewManUpdateFlags = ViewManEnableToggleFlags.AccumulateUpdates;

		#region properties

		/// <summary>
		/// The first view map of the view manager; null while no view shows it.
		/// </summary>
		public IViewMap ViewMap
		{
			get { return this.Count > 0 ? this[0] : null; }
		}

		/// <summary>
		/// The view of the first view map; null while no view shows the view manager.
		/// </summary>
		public IView View
		{
			get { return this.Count > 0 ? this[0].View : null; }
		}

		public Document ViewManDoc
		{
			get { return this.document; }
			set { this.document = value; }
		}

		public Guid ViewManGuid
		{
			get { return this.viewManGuid; }
		}

		/// <summary>
		/// The kind key a plug-in tags the view managers it creates with, to know them again; saved with the view.
		/// </summary>
		public Guid ViewManKey { get; set; }

		/// <summary>
		/// The foils and kinds of objects this view manager leaves out.
		/// </summary>
		public Visibility ViewVisibilities
		{
			get { return this.viewVisibilities ?? (this.viewVisibilities = new Visibility()); }
		}

		/// <summary>
		/// True for view managers whose new objects are view specific (sections, drawings).
		/// </summary>
		public virtual bool PrefersViewSpecific
		{
			get { return false; }
		}

		#endregion

		#region view maps

		/// <summary>
		/// Makes the view map that shows this view manager in the view.
		/// </summary>
		public abstract IViewMap CreateViewMap(IView view);

		/// <summary>
		/// Redraws every view map of this view manager.
		/// </summary>
		public virtual void UpdateAllViews(ViewUpdateReason reason, IViewMap viewMap)
		{
			foreach (IViewMap map in this.ToArray())
			{
				map.UpdateView(reason, viewMap);
			}
		}

		/// <summary>
		/// Stops updating the views; true when this call changed the state.
		/// </summary>
		public virtual bool Disable(bool accumulateUpdates)
		{
			return false;
		}

		public virtual void Enable(bool immediateUpdate)
		{
		}

		#endregion

		#region representation

		/// <summary>
		/// Whether the object shows in this view manager; a foil can hide its objects.
		/// </summary>
		public virtual bool IsObjectVisible(BaseObject baseObject)
		{
			if (!this.ViewVisibilities.IsObjectVisible(baseObject))
			{
				return false;
			}
			BView viewFoil = baseObject.Foil as BView;
			return viewFoil == null || viewFoil.IsVisibleIn(this);
		}

		public virtual void InsertRepresentation(BaseObject baseObject)
		{
		}

		public virtual void RemoveBaseObject(BaseObject baseObject, bool updateOnly)
		{
			baseObject.RemoveRepresentation(this, updateOnly);
		}

		public virtual void SelectObject(BaseObject baseObject)
		{
			baseObject.Select(this);
		}

		public virtual void DeselectObject(BaseObject baseObject)
		{
			baseObject.Deselect(this);
		}

		public virtual void ChangeBaseObjectDrawingPriority(BaseObject baseObject, int priority)
		{
			baseObject.DrawingPriority = priority;
		}

		/// <summary>
		/// The foils whose objects the user can pick in this view manager.
		/// </summary>
		public virtual BaseObjectCollList GetSelectableFoils()
		{
			return this.document != null ? this.document.GetSelectableFoils() : new BaseObjectCollList();
		}

		/// <summary>
		/// Called before a selectable foil leaves the document.
		/// </summary>
		public virtual void VisibilityFoilRemoved(BFoil foil)
		{
		}

		/// <summary>
		/// Builds the representation of every object of every foil of the document.
		/// </summary>
		public virtual void InsertAllObjects()
		{
			if (this.document == null)
			{
				return;
			}

			foreach (IBaseObject item in this.document.DocumentGroup.BaseObjectList.ToArray())
			{
				BFoil foil = item as BFoil;
				if (foil == null)
				{
					continue;
				}

				foreach (IBaseObject member in foil.BaseObjectList.ToArray())
				{
					BaseObject baseObject = member as BaseObject;
					if (baseObject != null)
					{
						this.InsertRepresentation(baseObject);
					}
				}
			}
		}

		/// <summary>
		/// Builds the representation of the objects again after the visibilities changed: the
		/// hidden ones drop out, the shown ones come in; then the views are drawn again.
		/// </summary>
		public virtual void AdjustVisibility()
		{
			bool disabled = this.Disable(true);
			this.RemoveAllObjects(false);
			this.InsertAllObjects();
			if (disabled)
			{
				this.Enable(true);
			}
			else
			{
				this.UpdateAllViews(ViewUpdateReason.ViewSettings, null);
			}
		}

		/// <summary>
		/// Drops the representation of every object of every foil of the document.
		/// </summary>
		public virtual void RemoveAllObjects(bool updateOnly)
		{
			if (this.document == null)
			{
				return;
			}

			foreach (IBaseObject item in this.document.DocumentGroup.BaseObjectList.ToArray())
			{
				BFoil foil = item as BFoil;
				if (foil == null)
				{
					continue;
				}

				foreach (IBaseObject member in foil.BaseObjectList.ToArray())
				{
					BaseObject baseObject = member as BaseObject;
					if (baseObject != null)
					{
						this.RemoveBaseObject(baseObject, updateOnly);
					}
				}
			}
		}

		#endregion

		#region serialization

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("ViewManGuid", this.viewManGuid);
			info.AddValue("ViewManKey", this.ViewManKey);
		}

		public virtual void OnDeserialization(object sender)
		{
		}

		/// <summary>
		/// Called when the whole document has been read and the view manager knows its document again.
		/// </summary>
		public virtual void OnDeserializationFinished()
		{
		}

		#endregion
	}
}
