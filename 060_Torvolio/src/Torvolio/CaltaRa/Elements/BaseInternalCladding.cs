/*
 * Models a room's internal cladding as a document element and defines one layer of a layered
 * build-up. The cladding keeps a cloned subset of a property list and references its parent room.
 * On committed data changes it rebuilds a closed prism solid from the room contour, spanning the
 * room level to a top height, and then refreshes its visualization. After deserialization only the
 * room's Guid is known, and OnReconstructReferences turns it back into a room reference before any
 * geometry can be built. BaseLayer holds a layer's name, width, load-bearing flag and separator
 * line, and finds its material through an index into an attached layout's material list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;


using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements
{
	/// <summary>
	/// Element whose solid fills the volume of one room; it is serialized with the room's Guid, not
	/// with the room object.
	/// </summary>
	[Serializable]
	public class BaseInternalCladding : AECElement
	{
		/// <summary>
		/// Live room reference. It is null when the parent node was not a room, when the saved Guid
		/// is empty or unresolved, or when the resolved room already has a cladding.
		/// </summary>
		private Torvolio.CaltaRa.Model.BRoom room;

		/// <summary>
		/// Set only by the deserialization constructor and read by OnReconstructReferences; objects
		/// built by the other constructors keep Guid.Empty here.
		/// </summary>
		private readonly System.Guid roomGuid;

		private Torvolio.CyGUI.Base.ICyDialogObject parentDialogObject;

		public BaseInternalCladding(Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, Torvolio.CaltaRa.Model.IAECModelNode parentNode, System.Collections.IList propsList)
			: base(doc)
		{
			Type thisType = typeof(BaseInternalCladding);
			foreach (object o in propsList)
			{
				Torvolio.CyCore.BaseProperties baseProperties = o as Torvolio.CyCore.BaseProperties;
				// Only exact type matches with subtype 0 are taken, so entries for subclasses or
				// other subtypes are skipped. Each entry is cloned so later edits to this element
				// stay out of the shared list.
				if (baseProperties != null && baseProperties.BaseObjectType == thisType && baseProperties.BaseObjectSubType == 0)
				{
					base.objectProps.Add((Torvolio.CyCore.BaseProperties)baseProperties.Clone());
				}
			}
			// If the parent node is not a room, room stays null and nothing is referenced.
			// Without a room, ConstructSolidGeometry builds no solid.
			room = parentNode as Torvolio.CaltaRa.Model.BRoom;
			if (room != null)
			{
				AddReferenceTo(room);
			}
			// Materials are prepared first; only then is the single material's visualization data
			// updated into visualizationMaterials.
			CladdingProps.Materials.CloneOrInstantiateVisuMaterials();
			CladdingProps.Material.UpdateVisuMaterials(visualizationMaterials);
		}

		/// <summary>
		/// Shares the source's room reference instead of copying the room. Clone then assigns a
		/// fresh objectGuid, whereas CloneUndo keeps whatever identity base(source) produced.
		/// </summary>
		public BaseInternalCladding(BaseInternalCladding source)
			: base(source)
		{
			room = source.Room;
			parentDialogObject = source.parentDialogObject;
		}

		/// <summary>
		/// Reads only the room Guid; room stays null until OnReconstructReferences resolves it.
		/// </summary>
		protected BaseInternalCladding(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			roomGuid = (System.Guid)info.GetValue("Room", typeof(System.Guid));
		}

		/// <summary>
		/// Rejects every kind of modification, whatever is requested.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			return false;
		}

		/// <summary>
		/// Null args, or null inner args, mean a committed change: geometry and visualization are
		/// rebuilt, the story preset is updated and the manager is notified. With dialog args, only
		/// DialogDataChange rebuilds, PreviewInit only refreshes the visualization, and other
		/// reasons stop here.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			// Materials are refreshed before any branch, so rebuilt geometry and previews use the
			// current materials.
			CladdingProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				ConstructSolidGeometry();
				visualizationObject = CreateVisualizationObject();
				if (room != null && room.Story != null)
				{
					// The story keeps this cladding's thickness as its preset, so the preset
					// follows the last committed value.
					room.Story.Props.CladdingThicknessPreset = Thickness;
				}
				AECManager.ChangeElement(this, false);
				return;
			}
			switch (eventArgs.EventArgs.Reason)
			{
				default:
					return;
				case Torvolio.CyGUI.Base.DialogChangeReason.DialogDataChange:
					break;
				case Torvolio.CyGUI.Base.DialogChangeReason.PreviewInit:
					UpdateVisualizationObject();
					return;
				case Torvolio.CyGUI.Base.DialogChangeReason.Interactive:
					return;
			}
			ConstructSolidGeometry();
			visualizationObject = CreateVisualizationObject();
		}

		/// <summary>
		/// Draws only in section views and only once a solid exists; other 2D views get nothing
		/// from this method.
		/// </summary>
		public override void Insert2DRep(Torvolio.CyCore.ViewMan2D viewMan)
		{
			if (solids == null || solids.Count == 0)
			{
				return;
			}
			if (viewMan is Torvolio.CyCore.ViewManSection)
			{
				InsertSolid2DRep(viewMan, Torvolio.CyGUI.Drawing.LineProperties.Default, Torvolio.CyCore.Hatchures.HatchFillProperties.Empty);
			}
		}

		/// <summary>
		/// Skips 3D output while no solid has been built, for example when room is null.
		/// </summary>
		public override void Insert3DRep(Torvolio.CyCore.ViewMan3D viewMan)
		{
			if (solids == null || solids.Count == 0)
			{
				return;
			}

            base.Insert3DRep(viewMan);
		}

		/// <summary>
		/// In top view, or with no view manager, the outline is a clone of the room contour, so
		/// callers cannot change the room's polygon. Other views use the base outline.
		/// </summary>
		public override Torvolio.CyMath.Geo2D.Poly2 GetPoly2D(Torvolio.CyCore.ViewMan2D viewMan)
		{
			if (viewMan == null || viewMan is Torvolio.CyCore.ViewManTopView)
			{
				if (room != null && room.Contour != null)
				{
					return (Torvolio.CyMath.Geo2D.Poly2)room.Contour.Clone();
				}
			}
			return base.GetPoly2D(viewMan);
		}

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		public override bool TransferToNewStory()
		{
			return false;
		}

		/// <summary>
		/// The fresh objectGuid makes the clone a separate document object that still points at the
		/// same room.
		/// </summary>
		public override object Clone()
		{
			return new BaseInternalCladding(this)
			{
				objectGuid = System.Guid.NewGuid()
			};
		}

		/// <summary>
		/// Keeps the source's identity so that undo restores the same object.
		/// </summary>
		public override object CloneUndo()
		{
			return new BaseInternalCladding(this);
		}

		/// <summary>
		/// Ignored while updatingObject is set. Removing a room from the document removes this
		/// cladding, and the removal is recorded for undo.
		/// </summary>
		protected override void OnBaseObjectNotification(Torvolio.CyCore.BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (updatingObject)
			{
				return;
			}
			if (eventArgs.Sender is Torvolio.CaltaRa.Model.BRoom && eventArgs.Description == Torvolio.CyCore.BaseObjectEventDescription.DocumentRemove)
			{
				base.Document.Remove(this, Document.UndoMode.Undo);
				return;
			}
			// For the opening that sent the event, removal or a forced export only updates this
			// element's view representation. Property, material, geometry, classification and
			// reference changes go on to the next opening.
			foreach (BaseOpening item in Openings)
			{
				if (item != eventArgs.Sender)
				{
					continue;
				}
				switch (eventArgs.Description)
				{
					case Torvolio.CyCore.BaseObjectEventDescription.PropsChanged:
					case Torvolio.CyCore.BaseObjectEventDescription.MaterialChanged:
					case Torvolio.CyCore.BaseObjectEventDescription.GeometryChanged:
					case Torvolio.CyCore.BaseObjectEventDescription.ClassificationChanged:
					case Torvolio.CyCore.BaseObjectEventDescription.PropReferenceModify:
						break;
					case Torvolio.CyCore.BaseObjectEventDescription.DocumentRemove:
					case Torvolio.CyCore.BaseObjectEventDescription.ExportForce:
						base.Document.ViewManRemove(this, updateOnly: true);
						return;
					case Torvolio.CyCore.BaseObjectEventDescription.DocumentAdd:
					case Torvolio.CyCore.BaseObjectEventDescription.Modified:
					case Torvolio.CyCore.BaseObjectEventDescription.VisibilityChanged:
					case Torvolio.CyCore.BaseObjectEventDescription.LayerChanged:
					case Torvolio.CyCore.BaseObjectEventDescription.ReferenceAdded:
						_ = eventArgs.Reactive;
						return;
				}
			}
		}

		/// <summary>
		/// Resolves the saved Guid to a room. A room that already has a cladding is rejected and
		/// room is set to null, so this path never gives a room a second cladding; otherwise the
		/// room takes this as its cladding. Material visualization is refreshed in every case.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			room = null;
			if (roomGuid != System.Guid.Empty)
			{
				room = objectDocument.FindBaseObjectByGuid(roomGuid) as Torvolio.CaltaRa.Model.BRoom;
			}
			if (room != null)
			{
				if (room.Cladding != null)
				{
					room = null;
				}
				else
				{
					room.SetCladding(this);
				}
			}
			CladdingProps.Material.UpdateVisuMaterials(visualizationMaterials);
		}

		/// <summary>
		/// Only SingularUpperCase gets the localized cladding name; every other case uses the base
		/// naming.
		/// </summary>
		public override string GetTypeName(Torvolio.CyGUI.Base.TypeNameCase nameCase)
		{
			if (nameCase == Torvolio.CyGUI.Base.TypeNameCase.SingularUpperCase)
			{
				return ResourceHelper.GetString("strInternalCladding");
			}
			return base.GetTypeName(nameCase);
		}

		/// <summary>
		/// Null args return null and add no pages. Otherwise the pages are added first, and then
		/// data, defaults and preview events are switched to custom handling.
		/// </summary>
		public override System.Collections.IList PreparePageDialog(Torvolio.CyGUI.Base.CyDialogPageArgs args)
		{
			if (args == null)
			{
				return null;
			}
			IList list = AddDialogPages(args);
			args.PageDialog.DataEventHandling = Torvolio.CyGUI.Base.PageEventHandlingType.PageCustomHandling;
			args.PageDialog.DefaultsEventHandling = Torvolio.CyGUI.Base.PageEventHandlingType.PageCustomHandling;
			args.PageDialog.PreviewEventHandling = Torvolio.CyGUI.Base.PageEventHandlingType.PageCustomHandling;
			return list;
		}

		/// <summary>
		/// The null check runs before the base call, so only a node that call has just supplied
		/// gets an immediate UpdateVisualizationObject.
		/// </summary>
		public override Torvolio.CyVisu.Public.ISceneNode GetVisualizationObject()
		{
			bool wasNull = visualizationObject == null;
			ISceneNode sceneNode = base.GetVisualizationObject();
			if (wasNull)
			{
				UpdateVisualizationObject();
			}
			return sceneNode;
		}

		/// <summary>
		/// Builds one closed solid from a top cap, one quad per contour edge and a bottom cap. Top
		/// is level + story height + 5.0, or level + 8.0 without a story; for example, level 0 with
		/// story height 2.5 gives a top of 7.5.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			// The old visualization is dropped before the solids are cleared, so no scene node
			// outlives its geometry.
			if (visualizationObject != null)
			{
				DisposeVisualizationObject(disposeBase: false);
			}
			ClearSolidGeometry();
			if (room == null)
			{
				return;
			}
			// The first material's visualization index is used for the whole solid.
			int visuMaterialIndex = CladdingProps.Materials[0].VisuMaterialIndex;
			Poly3List poly3List = new Poly3List();
			Poly2 contour = new Poly2();
			double bottom = room.Level;
			double top = bottom;
			if (room.Story != null)
			{
				top += room.Story.Height + 5.0;
			}
			else
			{
				top += 8.0;
			}
			// The contour is copied so that changing its winding does not alter the room's
			// polygon.
			contour.CopyValuesFrom(room.Contour);
			// Counter-clockwise winding for the top and clockwise for the bottom give the two caps
			// opposite orientations.
			contour.Winding = WindingRule.CounterClockwise;
			poly3List.Add(new Poly3(contour, top));
			for (int i = 0; i < contour.PointCount; i++)
			{
				// Wraps the last point back to index 0 so the closing edge also gets a side face;
				// with 4 points, i=3 pairs with 0.
				int next = i + 1;
				if (next >= contour.PointCount)
				{
					next = 0;
				}
				Poly3 side = new Poly3();
				// Points run bottom-i, bottom-next, top-next, top-i, which keeps every side quad
				// in the same order.
				side.Points.Add(new Vector3(contour.Points[i], bottom));
				side.Points.Add(new Vector3(contour.Points[next], bottom));
				side.Points.Add(new Vector3(contour.Points[next], top));
				side.Points.Add(new Vector3(contour.Points[i], top));
				poly3List.Add(side);
			}
			contour.Winding = WindingRule.Clockwise;
			poly3List.Add(new Poly3(contour, bottom));
			Torvolio.CySolid.Solid solid = new Torvolio.CySolid.Solid();
			solid.Construct(poly3List, visuMaterialIndex);
			// The texture frame starts at the bounding-box minimum on the bottom level and runs
			// along +x to the box's max x, so textures line up with the room's extent.
			BBox2 bBox = room.Contour.GetBBox();
			Vector3 origin = new Vector3(bBox.min);
			origin.z = bottom;
			Vector3 sideD = new Vector3(bBox.max.x, bBox.min.y, bottom);
			solid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(origin, sideD);
			Solids.Add(solid);
		}

		public Torvolio.CyGUI.Base.ICyDialogObject ParentDialogObject
		{
			get
			{
				return parentDialogObject;
			}
			set
			{
				parentDialogObject = value;
			}
		}

		public Torvolio.CaltaRa.Model.BRoom Room
		{
			get
			{
				return room;
			}
		}

		/// <summary>
		/// With a layout attached, reads return the layout thickness and writes also adjust the
		/// layout. The cladding's own thickness is written either way.
		/// </summary>
		public double Thickness
		{
			get
			{
				if (Layout != null)
				{
					return Layout.Thickness;
				}
				return CladdingProps.Thickness;
			}
			set
			{
				if (Layout != null)
				{
					Layout.AdjustLayout(value);
				}
				CladdingProps.Thickness = value;
			}
		}

		/// <summary>
		/// Looked up by type in objectProps on each access; the as-cast yields null when the found
		/// object has another type.
		/// </summary>
		public Elements.InternalCladding.BaseInternalCladdingProperties CladdingProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(Elements.InternalCladding.BaseInternalCladdingProperties)) as Elements.InternalCladding.BaseInternalCladdingProperties;
			}
		}

		public Elements.Layer.BaseLayoutProperties Layout
		{
			get
			{
				return objectProps.GetTypedObject(typeof(Elements.Layer.BaseLayoutProperties)) as Elements.Layer.BaseLayoutProperties;
			}
		}

		public double GetArea(bool topFace)
		{
			return 0.0;
		}

		public double GetVolume()
		{
			return 0.0;
		}

		/// <summary>
		/// A null source is ignored. After the values are copied, each material's visualization
		/// data is rebuilt into this element's visualizationMaterials.
		/// </summary>
		internal void CopyCladdingFrom(BaseInternalCladding source)
		{
			if (source == null)
			{
				return;
			}
			CladdingProps.CopyValuesFrom(source.CladdingProps);
			foreach (Torvolio.CaltaRa.Materials.IAECMaterial material in CladdingProps.Materials)
			{
				material.UpdateVisuMaterials(visualizationMaterials);
			}
		}

		/// <summary>
		/// Stores the room's Guid under "Room", or Guid.Empty when there is no room, matching what
		/// the deserialization constructor reads.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Room", room != null ? room.ObjectGuid : System.Guid.Empty);
		}

		public override bool HideInGroup
		{
			get
			{
				return true;
			}
		}
	}

	/// <summary>
	/// One layer with a load-bearing flag, name, width and separator line. Its material is not
	/// stored here but looked up by index in an attached layout.
	/// </summary>
	[Serializable]
	public class BaseLayer : System.ICloneable, System.IDisposable, System.Runtime.Serialization.ISerializable
	{
		private bool loadBearing;

		private string name;

		private double width;

		/// <summary>
		/// Readonly, so copies update its contents through CopyValuesFrom instead of replacing it.
		/// </summary>
		private readonly Torvolio.CyGUI.Drawing.LineProperties separator;

		private bool visible;

		private System.Guid layerGuid;

		/// <summary>
		/// Index into layoutProperties.Materials, where -1 means no material.
		/// </summary>
		private int materialIndex;

		private Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties layoutProperties;

		private bool disposed;

		/// <summary>
		/// Defaults are not load-bearing, the localized default name, width 0.365, visible, a new
		/// Guid, and no material or layout.
		/// </summary>
		public BaseLayer()
		{
			loadBearing = false;
			name = ResourceHelper.GetString("strDefaultLayerName");
			width = 0.365;
			separator = new Torvolio.CyGUI.Drawing.LineProperties();
			visible = true;
			layerGuid = System.Guid.NewGuid();
			materialIndex = -1;
			layoutProperties = null;
		}

		/// <summary>
		/// A null lineProperties throws; otherwise it is cloned so the caller's object stays
		/// independent.
		/// </summary>
		public BaseLayer(bool loadBearing, string name, double width, Torvolio.CyGUI.Drawing.LineProperties lineProperties)
		{
			if (lineProperties == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("lineProperties");
			}
			this.loadBearing = loadBearing;
			this.name = name;
			this.width = width;
			separator = (Torvolio.CyGUI.Drawing.LineProperties)lineProperties.Clone();
			visible = true;
			layerGuid = System.Guid.NewGuid();
			materialIndex = -1;
			layoutProperties = null;
		}

		/// <summary>
		/// The layout reference and material index are shared with the source, but layerGuid is not
		/// copied; Clone assigns a new one afterwards.
		/// </summary>
		public BaseLayer(BaseLayer source)
		{
			if (source == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("source", "Trying to initialize a 'BaseLayer' object using a null reference.");
			}
			loadBearing = source.loadBearing;
			name = source.name;
			width = source.width;
			separator = (Torvolio.CyGUI.Drawing.LineProperties)source.separator.Clone();
			visible = source.visible;
			materialIndex = source.materialIndex;
			layoutProperties = source.layoutProperties;
		}

		/// <summary>
		/// Material index and layout are not serialized. They reset to -1 and null and must be set
		/// again before Material returns anything.
		/// </summary>
		protected BaseLayer(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			loadBearing = (bool)info.GetValue("LoadBearing", typeof(bool));
			name = (string)info.GetValue("Name", typeof(string));
			width = (double)info.GetValue("Width", typeof(double));
			separator = (Torvolio.CyGUI.Drawing.LineProperties)info.GetValue("Separator", typeof(Torvolio.CyGUI.Drawing.LineProperties));
			visible = (bool)info.GetValue("Visible", typeof(bool));
			layerGuid = (System.Guid)info.GetValue("LayerGuid", typeof(System.Guid));
			materialIndex = -1;
			layoutProperties = null;
		}

		[Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute(typeof(ResourceHelper), "strLoadBearing", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Store)]
		public bool LoadBearing
		{
			get
			{
				return loadBearing;
			}
			set
			{
				loadBearing = value;
			}
		}

		[Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute(typeof(ResourceHelper), "strName", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Store)]
		public string Name
		{
			get
			{
				return name;
			}
			set
			{
				name = value;
			}
		}

		[Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute(typeof(ResourceHelper), "strThickness", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Store)]
		public double Width
		{
			get
			{
				return width;
			}
			set
			{
				width = value;
			}
		}

		[Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute(typeof(ResourceHelper), "strSeparator", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Dialog)]
		public Torvolio.CyGUI.Drawing.LineProperties Separator
		{
			get
			{
				return separator;
			}
		}

		public bool Visible
		{
			get
			{
				return visible;
			}
			set
			{
				visible = value;
			}
		}

		public System.Guid LayerGuid
		{
			get
			{
				return layerGuid;
			}
		}

		/// <summary>
		/// Returns null unless a layout is set and the index lies in 0..Count-1; for example, index
		/// 2 with 2 materials gives null.
		/// </summary>
		[Torvolio.PrilaZo.Attributes.AssignablePropertyAttribute(typeof(ResourceHelper), "strMaterial", Torvolio.PrilaZo.Attributes.AssignablePropertyType.Reference)]
		public Torvolio.CaltaRa.Materials.IAECMaterial Material
		{
			get
			{
				if (layoutProperties != null && materialIndex >= 0 && materialIndex < layoutProperties.Materials.Count)
				{
					return layoutProperties.Materials[materialIndex];
				}
				return null;
			}
		}

		internal int MaterialIndex
		{
			get
			{
				return materialIndex;
			}
			set
			{
				materialIndex = value;
			}
		}

		internal Torvolio.CaltaRa.Elements.Layer.BaseLayoutProperties LayoutProperties
		{
			get
			{
				return layoutProperties;
			}
			set
			{
				layoutProperties = value;
			}
		}

		/// <summary>
		/// Delegates to the destination's CopyValuesFrom so that overrides there apply; copying
		/// onto itself does nothing.
		/// </summary>
		public virtual void CopyValuesTo(BaseLayer destination)
		{
			if (destination == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}
			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copies only the stored values, so layerGuid, materialIndex and layoutProperties keep the
		/// destination's values. The separator is updated in place because it is readonly.
		/// </summary>
		public virtual void CopyValuesFrom(BaseLayer source)
		{
			if (source == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("source");
			}
			if (source == this)
			{
				return;
			}
			loadBearing = source.loadBearing;
			name = source.name;
			width = source.width;
			separator.CopyValuesFrom(source.separator);
			visible = source.visible;
		}

		/// <summary>
		/// Each clone gets its own Guid.
		/// </summary>
		public object Clone()
		{
			return new BaseLayer(this)
			{
				layerGuid = System.Guid.NewGuid()
			};
		}

		/// <summary>
		/// Only the separator is released, and only when disposing is true.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing && separator != null)
				{
					separator.Dispose();
				}
			}
			disposed = true;
		}

		public void Dispose()
		{
			Dispose(disposing: true);
		}

		/// <summary>
		/// Writes the same keys the deserialization constructor reads; material index and layout
		/// are left out.
		/// </summary>
		public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			info.AddValue("LoadBearing", loadBearing);
			info.AddValue("Name", name);
			info.AddValue("Width", width);
			info.AddValue("Separator", separator);
			info.AddValue("Visible", visible);
			info.AddValue("LayerGuid", layerGuid);
		}
	}
}
