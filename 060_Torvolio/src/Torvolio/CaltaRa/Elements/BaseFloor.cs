/*
 * A building-model floor element that keeps its outline and thickness in property objects, links
 * itself to a containing room and turns the outline into 3D solids. Geometry always flows through
 * ConstructSolidGeometry, which builds one slab per layout layer stacked down from the top, cuts
 * the openings and then sweeps a single hull solid. Face polygons for area and top-view drawing
 * are collected from those solids on demand. The room link is saved as a Guid and resolved after
 * loading, and can also be re-chosen by containment on the story. Notifications from the room and
 * from openings either rebuild the geometry or remove the floor.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Floor;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements
{
	[Serializable]
	public class BaseFloor : AECElement, ICyDialogFellowObject, IAreaProvider, IVolumeProvider, ILengthProvider
	{
		#region Fields

		/// <summary>
		/// Room this floor belongs to. Move moves it along with the floor, undo swaps it for its
		/// cloned instance, and GetObjectData writes only its Guid.
		/// </summary>
		private BRoom room;
		/// <summary>
		/// Set only by the deserialization constructor and read in OnReconstructReferences, where
		/// Guid.Empty means no room.
		/// </summary>
		private readonly Guid roomGuid;
		/// <summary>
		/// Fallback top-view fill, used when neither the view nor the material supplies one.
		/// </summary>
		private static readonly HatchFillProperties defaultHatchFill = CreateDefaultHatchFill();
		/// <summary>
		/// Backing field of ParentDialogObject; OnDocumentUndoRedo redirects it like room when it
		/// points at a room.
		/// </summary>
		private ICyDialogObject parentDialogObject;
		/// <summary>
		/// One sweep of the whole contour by the total thickness, separate from the layer solids.
		/// It is rebuilt by ConstructSolidGeometry or lazily by HullSolid.
		/// </summary>
		private Solid hullSolid;

		#endregion

		#region Constructors

		/// <summary>
		/// Each matching property object is cloned, so the new floor never shares property
		/// instances with propsList. When the parent node is a room on a story, the floor thickness
		/// comes from that story's floor height preset.
		/// </summary>
		public BaseFloor(Document doc, BFoil foil, IAECModelNode parentNode, Poly2 contour, IList propsList)
			: base(doc)
		{
			Type type = typeof(BaseFloor);
			foreach (object props in propsList)
			{
				BaseProperties baseProp = props as BaseProperties;
				if (baseProp != null && baseProp.BaseObjectType == type && baseProp.BaseObjectSubType == 0)
					objectProps.Add((BaseProperties)baseProp.Clone());
			}
			room = parentNode as BRoom;
			BStory item = room != null ? room.Parent as BStory : null;
			if (item != null)
			{
				if (Layout != null)
					Layout.AdjustLayout(item.Props.FloorHeightPreset);
				FloorProps.Thickness = item.Props.FloorHeightPreset;
			}
			AddReferenceTo(room);
			transformation.Reset();
			// The transformation origin sits at the first contour point at working-plane height,
			// while Contour itself is copied unchanged. Move and Rotate therefore have to update
			// the contour and the transformation separately.
			Vector3 translation = new Vector3(contour.Points[0]) { z = foil.WorkingPlane.PlanePoint.z };
			transformation.Move(translation);
			Contour.CopyValuesFrom(contour);
			// Winding is forced before redundant points are removed, and both happen before any
			// solid is built from the contour.
			Contour.Winding = WindingRule.Right;
			Contour.RemoveUnnecessaryPoints();
			FloorProps.Materials.CloneOrInstantiateVisuMaterials();
			FloorProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			Layout.Materials.CloneOrInstantiateVisuMaterials();
			drawingPriority = AECManager.floorDrawingPriority;
			// Runs last because it reads the contour, thickness, layout and materials that were
			// set above.
			this.ConstructSolidGeometry();
		}

		/// <summary>
		/// Unlike the document constructor, the matching property objects are added without
		/// cloning, so they stay shared with propsList.
		/// </summary>
		public BaseFloor(IList propsList)
			: base((Document)null)
		{
			Type type = typeof(BaseFloor);
			foreach (object props in propsList)
			{
				BaseProperties baseProp = props as BaseProperties;
				if (baseProp != null && baseProp.BaseObjectType == type && baseProp.BaseObjectSubType == 0)
					objectProps.Add(baseProp);
			}
			FloorProps.Materials.InstantiateVisuMaterials(true);
			FloorProps.Material.UpdateVisuMaterials(visualizationMaterials);
			this.ConstructSolidGeometry();
		}

		/// <summary>
		/// Shares the room and dialog parent with source. Clone then assigns a fresh Guid, while
		/// CloneUndo keeps it so an undo entry still refers to the same object.
		/// </summary>
		public BaseFloor(BaseFloor source)
			: base(source)
		{
			room = source.Room;
			parentDialogObject = source.parentDialogObject;
		}

		/// <summary>
		/// Only the room Guid is read here; the room object itself is looked up later in
		/// OnReconstructReferences.
		/// </summary>
		protected BaseFloor(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			roomGuid = (Guid)info.GetValue("Room", typeof(Guid));
		}
            
		#endregion

		/// <summary>
		/// Splits the referenced objects into rooms and everything else. Non-room references are
		/// re-attached and room references dropped, and then the room is re-chosen from the story:
		/// the first room whose contour contains every floor vertex wins. For example, a square
		/// floor whose four corners all lie inside room A is re-linked to A. If no room matches, no
		/// room reference is added.
		/// </summary>
		public override void ReAttachReferences()
		{
			BaseObjectCollList list = new BaseObjectCollList();
			BaseObjectCollList list1 = new BaseObjectCollList();
			foreach (Guid guid in ReferencedGuids)
			{
				BaseObject item = Document.FindBaseObjectByGuid(guid) as BaseObject;
				if (item != null)
				{
					BRoom bRoom = item as BRoom;
					if (bRoom == null)
						list1.Add(item);
					else
						list.Add(bRoom);
				}
			}
			foreach (BaseObject baseObject in list1)
				ReAttachReferenceTo(baseObject);
			foreach (BRoom bRoom1 in list)
				RemoveReferenceTo(bRoom1, true);
			BStory storyFromFoil = AECManager.GetStoryFromFoil(Document, Foil);
			if (storyFromFoil == null)
				return;
			foreach (BRoom room in storyFromFoil.Rooms)
			{
				bool flag = true;
				foreach (Vector2 pPoint in Contour.Points)
				{
					if (room.Contour.IsPointInside(pPoint, true, true))
						continue;
					flag = false;
					break;
				}
				if (!flag)
					continue;
				this.room = room;
				AddReferenceTo(room);
				return;
			}
		}

		/// <summary>
		/// True when any of the four modification flags is present in the combined value.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			return FlagSet.AnyFlagsSet(modification, Modifications.Twist | Modifications.Stretch | Modifications.MoveVertex | Modifications.Resize);
		}

		/// <summary>
		/// Stretch, MoveVertex and Twist return true; every other single flag, Resize included,
		/// returns false.
		/// </summary>
		public override bool IgnoreMutableFlagForMutateToolButtons(Modifications modFlag)
		{
			switch (modFlag)
			{
				case Modifications.Stretch:
				case Modifications.MoveVertex:
					return true;
				default:
					return modFlag == Modifications.Twist;
			}
		}

		/// <summary>
		/// After new property values are applied, the translation keeps its x and y but its z
		/// becomes working-plane z plus Level. For example, plane z 3.0 and level 0.2 give 3.2.
		/// Reset also discards any rotation held in the transformation.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);
			foreach (AECMaterial material in FloorProps.Materials)
				material.UpdateVisuMaterials(visualizationMaterials);
			if (Foil != null)
			{
				Vector3 translates = transformation.ExtractTranslate();
				transformation.Reset();
				translates.z = Foil.WorkingPlane.PlanePoint.z + FloorProps.Level;
				transformation.Move(translates);
			}
			// Without dialog arguments the geometry and visualization are fully rebuilt.
			// Display-only reasons refresh the visualization alone, Geometry rebuilds everything,
			// and other reasons stop here.
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				this.ConstructSolidGeometry();
				visualizationObject = this.CreateVisualizationObject();
				return;
			}
			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.Graphics:
				case DialogChangeReason.Units:
				case DialogChangeReason.Visibility:
				case DialogChangeReason.VisualParamChanged:
				case DialogChangeReason.NonVisualParamChanged:
					UpdateVisualizationObject();
					return;
				case DialogChangeReason.Geometry:
					this.ConstructSolidGeometry();
					visualizationObject = this.CreateVisualizationObject();
					return;
				default:
					return;
			}
		}

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
			base.UpdateModified(eventArgs);
			if (eventArgs == null)
				return;
			// On a level change, every hole placed on any foil of the adjacent story whose
			// insertion point lies inside the contour is added as an opening and cut out.
			if (eventArgs.Description == BaseObjectEventDescription.ExtOperationLevelChange)
			{
				BStory storyFromFoil = AECManager.GetStoryFromFoil(Document, Foil);
				if (storyFromFoil != null)
				{
					BStory baseStory = storyFromFoil.Building.GetAdjacentStory(storyFromFoil, false);
					if (baseStory != null)
					{
						// The floor leaves the views before the openings change and re-enters them
						// afterwards.
						this.Document.ViewManRemove(this, false);
						foreach (IBaseObject baseFoil in baseStory.Foils.BaseObjectList)
						{
							BFoil bfoil = baseFoil as BFoil;
							if (bfoil != null)
							{
								foreach (IBaseObject baseObject in bfoil.BaseObjectList)
								{
									BaseHole baseHole = baseObject as BaseHole;
									if (baseHole != null)
									{
										Vector3 translates = baseHole.Transformation.ExtractTranslate();
										if (Contour.IsPointInside(new Vector2(translates), true, true))
										{
											AddOpening(baseHole);
											CutOutOpening(baseHole);
										}
									}
								}
							}
						}
						this.Document.ViewManInsert(this, false);
					}
				}
			}
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// The room moves first, then the element, then the contour, which is not expressed
			// relative to the transformation. The texture anchor points also move in plan only.
			if (room != null)
				room.Move(translation, createUndoEntry);
			base.Move(translation, createUndoEntry);
			Contour.Translate(translation.x, translation.y);
			BaseFloorProperties floorProps = FloorProps;
			if (floorProps.TexMat != null)
			{
				floorProps.TexMat[0].Translate(translation.x, translation.y, 0.0);
				floorProps.TexMat[1].Translate(translation.x, translation.y, 0.0);
			}
		}

		/// <summary>
		/// Texture anchor points turn with the element, and the solids are rebuilt afterwards so
		/// the layer texture matrix follows them.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			BaseFloorProperties floorProps = FloorProps;
			if (FloorProps.TexMat != null)
			{
				floorProps.TexMat[0].Rotate(center, axis, angle);
				floorProps.TexMat[1].Rotate(center, axis, angle);
			}
			this.ConstructSolidGeometry();
		}

		/// <summary>
		/// In top view the fill is chosen in this order: the fill the view supplies, then the
		/// material fill if enabled, then the default hatch. The cut top face (ContourEx) is
		/// preferred over the plain contour when it exists.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			if (IsInvisibleByMutator())
				return;
			BaseFloorProperties floorProps = FloorProps;
			if (floorProps == null)
				return;
			if (viewMan is ViewManTopView)
			{
				HatchFillProperties fillProperties = ((ViewManTopView)viewMan).GetFillProperties(this);
				if (fillProperties != null)
				{
					Poly3Ex contourEx = ContourEx;
					if (contourEx != null)
						viewMan.InsertPoly3Ex(this, contourEx, floorProps.LineProps, fillProperties, V2DObjectBehaviorFlags.VisibleInLinework | V2DObjectBehaviorFlags.VisisbleInFill | V2DObjectBehaviorFlags.RequiresZBuffer);
					else
						viewMan.InsertPoly2(this, Contour, floorProps.LineProps, fillProperties, V2DObjectBehaviorFlags.VisibleInLinework | V2DObjectBehaviorFlags.VisisbleInFill | V2DObjectBehaviorFlags.RequiresZBuffer);
				}
				else if (floorProps.UseMaterialFillProps)
				{
					Poly3Ex contourEx = ContourEx;
					if (contourEx != null)
						viewMan.InsertPoly3Ex(this, contourEx, floorProps.LineProps, floorProps.Material.FillStyle, V2DObjectBehaviorFlags.VisibleInLinework | V2DObjectBehaviorFlags.VisisbleInFill | V2DObjectBehaviorFlags.RequiresZBuffer);
					else
						viewMan.InsertPoly2(this, Contour, floorProps.LineProps, floorProps.Material.FillStyle, V2DObjectBehaviorFlags.VisibleInLinework | V2DObjectBehaviorFlags.VisisbleInFill | V2DObjectBehaviorFlags.RequiresZBuffer);
				}
				else
					viewMan.InsertPoly2(this, Contour, floorProps.LineProps, BaseFloor.defaultHatchFill, V2DObjectBehaviorFlags.Snapable | V2DObjectBehaviorFlags.VisibleInLinework | V2DObjectBehaviorFlags.RequiresZBuffer);
			}
			// Section views draw the solids with the default line and an empty fill.
			if (viewMan is ViewManSection)
				this.InsertSolid2DRep(viewMan, LineProperties.Default, HatchFillProperties.Empty);
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
			// Without solids nothing is inserted in 3D, not even what the base would add.
			if (solids == null || solids.Count == 0)
				return;
			base.Insert3DRep(viewMan);
		}

		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			// Top view and a null view both get a copy of the contour, so callers cannot alter the
			// floor through it.
			if (viewMan == null || viewMan is ViewManTopView)
				return new Poly2(Contour);
			return base.GetPoly2D(viewMan);
		}

		public override string GetToolTipInfoObjectText()
		{
			// Appends the room name on a new line after the base text.
			if (room != null) return String.Format("{0},<br/>{1}", base.GetToolTipInfoObjectText(), room.Props.ObjectName);
			return base.GetToolTipInfoObjectText();
		}

		#region IClonable Members

		public override object Clone()
		{
			return new BaseFloor(this)
			{
				objectGuid = Guid.NewGuid()
			};
		}

		public override object CloneUndo()
		{
			return new BaseFloor(this);
		}
            
		#endregion

		/// <summary>
		/// Ignored while this floor is itself updating. Deleting any room the floor listens to
		/// removes the floor. Only the first opening matching the sender is handled.
		/// </summary>
		protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
		{
			base.OnBaseObjectNotification(eventArgs);
			if (updatingObject)
				return;
			if (eventArgs.Sender is BRoom && eventArgs.Description == BaseObjectEventDescription.Deleted)
			{
				Document.Remove(this, Document.UndoMode.Silent);
				return;
			}
			foreach (IAECElement aecElement in Openings)
			{
				if (aecElement != eventArgs.Sender)
					continue;
				switch (eventArgs.Description)
				{
					case BaseObjectEventDescription.GeometryChanged:
					case BaseObjectEventDescription.MaterialChanged:
					case BaseObjectEventDescription.PropertyChanged:
					case BaseObjectEventDescription.PropertyValueChanged:
					case BaseObjectEventDescription.ParentGroupChanged:
						// Reactive notifications are skipped so that only direct changes to the
						// opening trigger a rebuild.
						if (!eventArgs.Reactive)
						{
							// Views are re-enabled only if this call was the one that disabled
							// them, and the finally block ensures this even when the rebuild
							// throws.
							bool flag = Document.DisableAllViewMans(ViewManUpdateFlags);
							try
							{
								Document.ViewManRemove(this, false);
								this.ConstructSolidGeometry();
								Document.ViewManInsert(this, false);
							}
							finally
							{
								if (flag)
									Document.EnableAllViewMans(true);
							}
						}
						return;
					case BaseObjectEventDescription.Deleted:
					case BaseObjectEventDescription.OwnerChanged:
						bool flag1 = Document.DisableAllViewMans(ViewManUpdateFlags);
						try
						{
							Document.ViewManRemove(this, false);
							// The opening is detached before the rebuild so the solids are built
							// without its cut.
							RemoveOpening(aecElement as BaseOpening);
							this.ConstructSolidGeometry();
							Document.ViewManInsert(this, false);
						}
						finally
						{
							if (flag1)
								Document.EnableAllViewMans(true);
						}
						return;
				}
			}
		}

		/// <summary>
		/// Handles Modify undo entries that do not contain this floor. The object and clone stacks
		/// are walked in parallel, and wherever both hold a room at the same position, room and
		/// parentDialogObject are moved from the old instance to its clone. For example, ObjStack
		/// [A] and ClonedObjStack [A'] turn room A into A'.
		/// </summary>
		protected override void OnDocumentUndoRedo(Document sender, UndoRedoData undoRedoData)
		{
			base.OnDocumentUndoRedo(sender, undoRedoData);
			if (undoRedoData == null || undoRedoData.UndoRedoEntry == null || undoRedoData.UndoRedoEntry.TheType != UndoManager.UndoType.Modify || undoRedoData.UndoRedoEntry.ObjStack.Contains(this))
				return;
			IEnumerator enumerator = undoRedoData.UndoRedoEntry.ObjStack.GetEnumerator();
			IEnumerator en = undoRedoData.UndoRedoEntry.ClonedObjStack.GetEnumerator();
			while (enumerator.MoveNext() && en.MoveNext())
			{
				BRoom bRoom = enumerator.Current as BRoom;
				BRoom bRoom1 = en.Current as BRoom;
				if (bRoom != null && bRoom1 != null)
				{
					if (room == bRoom)
						room = bRoom1;
					if (parentDialogObject == bRoom)
						parentDialogObject = bRoom1;
				}
			}
		}

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
			// Group objects and an empty Guid both leave the floor without a room.
			room = (!roomGuid.Equals(Guid.Empty) && !IsGroupObject ? objectDocument.FindBaseObjectByGuid(roomGuid) as BRoom : null);
			if (room != null && !HasReferenceTo(room))
				AddReferenceTo(room);
			FloorProps.Material.UpdateVisuMaterials(visualizationMaterials);
		}

		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			this.ConstructSolidGeometry();
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
					return ResourceHelper.GetString("strFloorSingular");
				case TypeNameCase.Plural:
					return ResourceHelper.GetString("strFloorPlural");
				case TypeNameCase.Genitive:
					return ResourceHelper.GetString("strFloorGenitive");
				default:
					return base.GetTypeName(nameCase);
			}
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null)
				return null;
			args.PageDialog.Text = FloorProps.ObjectName;
			IList pageData = AddDialogPages(args);
			// Data, defaults and preview are applied only when the dialog is confirmed with OK.
			args.PageDialog.DataEventHandling =
				args.PageDialog.DefaultsEventHandling =
				args.PageDialog.PreviewEventHandling = PageEventHandlingType.OnlyOnOk;
			return pageData;
		}

		public override bool AllowDrawCustom
		{
			get { return false; }
		}

		public override ISceneNode GetVisualizationObject()
		{
			// Records whether the base call creates the visualization object, so a newly created
			// one is filled once by UpdateVisualizationObject.
			bool isNull = visualizationObject == null;
			ISceneNode node = base.GetVisualizationObject();
			if (isNull)
				UpdateVisualizationObject();
			return node;
		}

		/// <summary>
		/// The order matters: the old visualization and solids are dropped, face polygons are
		/// cleared so area queries recollect them, layers are built, openings cut into them, and
		/// the hull swept last.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			base.ConstructSolidGeometry();
			if (visualizationObject != null)
				DisposeVisualizationObject(false);
			ClearSolidGeometry();
			FacesPolys.Clear();
			this.BuildLayerSolids();
			this.CutOutOpenings();
			this.BuildHullSolid();
		}

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		public override bool TransferToNewStory()
		{
			return false;
		}

		public override void OnNewStoryInserted(BStory story, double offset)
		{
			base.OnNewStoryInserted(story, offset);
		}

		public override void OnStoryLevelChanged(BStory story, double offset)
		{
			base.OnStoryLevelChanged(story, offset);
		}

		public override void OnStoryHeightChanged(BStory story, double offset)
		{
			base.OnStoryHeightChanged(story, offset);
		}

		public override double Level
		{
			get { return FloorProps.Level; }
			set { FloorProps.Level = value; }
		}

		#region ICyDialogFellowObject

		public ICyDialogObject ParentDialogObject
		{
			get { return parentDialogObject; }
			set { parentDialogObject = value; }
		}

		#endregion

		#region IAreaProvider

		/// <summary>
		/// Returns the area of the first collected face whose normal is close to +Z, which is the
		/// top face after openings are cut. It returns 0 when none matches.
		/// </summary>
		public double GetArea(params object[] options)
		{
			Vector3 vector34 = PrepareFacePolys(true);
			foreach (Poly3Ex item in solidFacePolys)
			{
				if (item.GetPolygonPlane().Normal.NearEqual(vector34))
					return item.Area;
			}
			return 0;
		}

		public AreaResult GetAreaResult(params object[] options)
		{
			Vector3 vector34 = PrepareFacePolys(true);
			foreach (Poly3Ex item in solidFacePolys)
			{
				if (item.GetPolygonPlane().Normal.NearEqual(vector34))
					return FormulaCreator.CreateAreaResult(item);
			}
			return null;
		}

		#endregion

		#region IVolumeProvider

		/// <summary>
		/// Sums the volumes of the separate layer solids, building them first if there are none.
		/// </summary>
		public double GetVolume(params object[] options)
		{
			if (solids == null || solids.Count == 0)
				ConstructSolidGeometry();
			double volume = 0;
			foreach (Solid solid in Solids)
			{
				volume += solid.Volume();
			}
			return volume;
		}

		/// <summary>
		/// Merges all layer solids into a single solid, starting from a clone of the first, so that
		/// the result describes one body. It returns null when no solid can be built.
		/// </summary>
		public VolumeResult GetVolumeResult(params object[] options)
		{
			if (solids == null || solids.Count == 0)
				ConstructSolidGeometry();
			if (solids == null || solids.Count == 0)
				return null;
			Solid mergedSolid = new Solid(solids[0].Clone() as Solid);
			for (int i = 1; i < Solids.Count; ++i)
			{
				mergedSolid = Solid.Merge(mergedSolid, solids[i]);
			}
			return FormulaCreator.CreateVolumeResult(mergedSolid);
		}

		#endregion

		#region ILengthProvider

		/// <summary>
		/// Perimeter of the plan contour; 0 when there is no contour.
		/// </summary>
		public double GetLength(params object[] options)
		{
			Poly2 poly = Contour;
			if (poly == null)
				return 0;
			return poly.Length;
		}

		public LengthResult GetLengthResult(params object[] options)
		{
			Poly2 poly = Contour;
			if (poly == null)
				return null;
			// The contour is lifted to the transformation origin height so the length result sits
			// at floor level.
			return FormulaCreator.CreateLengthResult(new Poly3(poly, transformation.Matrix.Origin.z));
		}

		#endregion

		#region Properties

		public BRoom Room
		{
			get { return room; }
			set { room = value; }
		}

		/// <summary>
		/// Returns the live polygon stored in FloorProps, so CopyValuesFrom or Translate on it
		/// changes the floor directly.
		/// </summary>
		public Poly2 Contour
		{
			get { return FloorProps.Polygon; }
		}

		/// <summary>
		/// First upward-facing face of the solids, or null. Unlike Contour, it reflects openings
		/// cut out of the floor.
		/// </summary>
		public Poly3Ex ContourEx
		{
			get
			{
				Vector3 vector34 = PrepareFacePolys(true);
				Poly3ExList polys = solidFacePolys.GetPolys(vector34);
				if (polys != null && polys.Count > 0)
					return polys[0];
				return null;
			}
		}

		/// <summary>
		/// The layout thickness wins when a layout exists. The setter reshapes the layout layers
		/// and also stores the value in FloorProps, which BuildLayerSolids uses for the top height.
		/// </summary>
		public double Thickness
		{
			get
			{
				return Layout != null ? Layout.Thickness : FloorProps.Thickness;
			}
			set
			{
				if (Layout != null)
					Layout.AdjustLayout(value);
				FloorProps.Thickness = value;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.CommonSettings)]
		public BaseFloorProperties FloorProps
		{
			get
			{
				// Looked up by type in objectProps; null when no such property object is present.
				return objectProps.GetTypedObject(typeof(BaseFloorProperties)) as BaseFloorProperties;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strLayoutProps", AssignablePropertyType.Component)]
		public BaseLayoutProperties Layout
		{
			get
			{
				return objectProps.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties;
			}
		}

		public Solid HullSolid
		{
			get
			{
				// Built on first access. It stays null when the thickness is zero or less.
				if (hullSolid == null)
					this.BuildHullSolid();
				return hullSolid;
			}
		}

		#endregion

		/// <summary>
		/// Replaces the contour with the room contour computed against the given wall segments.
		/// This happens only for a room placed directly on a story and only when the result is
		/// valid, and solids are rebuilt only if rebuild is set.
		/// </summary>
		public void AdjustContourToOpenings(bool rebuild, WallSegmentList segments)
		{
			if (room == null)
				return;
			if (!(room.Parent is BStory))
				return;
			Poly2 poly2 = room.CreateContour(false, true, segments);
			if (poly2 != null && poly2.IsValid)
			{
				Contour.CopyValuesFrom(poly2);
				if (rebuild)
					this.ConstructSolidGeometry();
			}
		}

		internal void AdoptPropertiesFrom(BaseFloor source)
		{
			if (source == null)
				return;
			// The own contour is saved because copying all properties from source would overwrite
			// the polygon held in FloorProps. Solids are not rebuilt here.
			Poly2 poly2 = new Poly2(Contour);
			ClearVisualizationMaterials();
			visualizationMaterials = source.visualizationMaterials.Copy();
			Properties.CopyValuesFrom(source.Properties);
			FloorProps.Materials.CloneOrInstantiateVisuMaterials();
			FloorProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			Contour.CopyValuesFrom(poly2);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// Guid.Empty is written when there is no room, which OnReconstructReferences reads
			// back as no room.
			info.AddValue("Room", room != null ? room.ObjectGuid : Guid.Empty);
		}

		/// <summary>
		/// Disposes the previous hull first. For example, an origin z of 3.0 and a thickness of
		/// 0.25 sweep the right-wound contour from 3.0 up to 3.25.
		/// </summary>
		private void BuildHullSolid()
		{
			if (hullSolid != null)
			{
				hullSolid.Dispose();
				hullSolid = null;
			}
			if (Thickness <= 0)
				return;
			hullSolid = new Solid();
			Poly2 mActPolygon = new Poly2(Contour);
			mActPolygon.Winding = WindingRule.Right;
			hullSolid.Sweep(new Poly3(mActPolygon, transformation.Matrix.Origin.z), new Vector3(0.0, 0.0, Thickness), -1, -1, -1);
		}
            
		/// <summary>
		/// Builds the solids if there are none and collects their face polygons only while the list
		/// is empty. It returns +Z for upward and -Z otherwise, for callers to match face normals
		/// against.
		/// </summary>
		private Vector3 PrepareFacePolys(bool upward)
		{
			if (solids == null || solids.Count == 0)
				ConstructSolidGeometry();
			if (solids != null && solidFacePolys.Count == 0)
			{
				foreach (Solid solid in solids)
					solidFacePolys.AddRange(solid.FacesPolys());
			}
			return upward ? Vector3.unitZ : Vector3.unitZ.Inverted();
		}

		private void BuildLayerSolids()
		{
			// Layers stack downward from the top at origin z plus thickness. For example, with z
			// 3.0, thickness 0.3 and layers 0.05 and 0.25, the first layer spans 3.30 to 3.25 and
			// the second 3.25 to 3.0.
			double num4 = transformation.ExtractTranslate().z + FloorProps.Thickness;
			BBox2 bboX = Contour.GetBBox();
			new Vector3(bboX.min);
			new Vector3(bboX.max.x, bboX.min.y, 0.0);
			Matrix34 matrix34_8;
			// Texture orientation comes from the two stored texture points, or failing that from
			// the first and last contour points.
			if (FloorProps.TexMat != null)
				matrix34_8 = Matrix34.FromTwoPointsInvers(new Vector3(FloorProps.TexMat[0]), new Vector3(FloorProps.TexMat[1]));
			else
				matrix34_8 = Matrix34.FromTwoPointsInvers(new Vector3(Contour.Points[0]), new Vector3(Contour.Points[Contour.PointCount - 1]));
			Poly2 poly2_1 = new Poly2(Contour);
			Poly2 poly2_2 = new Poly2(Contour);
			// The bottom face copy gets the opposite winding to the top face.
			poly2_2.Winding = WindingRule.Left;
			for (int index = 0; index < Layout.Layers.Count; ++index)
			{
				BaseLayer item = Layout.Layers[index];
				// Layers of zero or negative width produce no solid and do not lower the top.
				if (item.Width > 0)
				{
					Poly3List faces = new Poly3List();
					faces.Add(new Poly3(poly2_1, num4));
					faces.Add(new Poly3(poly2_2, num4 - item.Width));
					// One quad side face per contour edge; the last edge wraps back to point 0 to
					// close the slab.
					for (int index1 = 0; index1 < Contour.PointCount; ++index1)
					{
						int index2 = index1 + 1;
						if (index2 >= Contour.PointCount)
							index2 = 0;
						faces.Add(new Poly3 { Points = 
					{
						new Vector3(Contour.Points[index1], num4 - item.Width),
						new Vector3(Contour.Points[index2], num4 - item.Width),
						new Vector3(Contour.Points[index2], num4),
						new Vector3(Contour.Points[index1], num4)
					}});
					}
					Solid mSolid = new Solid();
					mSolid.Construct(faces, FloorProps.Materials[0].VisuMaterialIndex);
					// Layer index i takes layout material i, while the face material index comes
					// from the first floor material.
					mSolid.MaterialInfo = Layout.Materials[index];
					solids.Add(mSolid);
					num4 -= item.Width;
					mSolid.TextureMatrixInverted = matrix34_8;
				}
			}
		}

		private static HatchFillProperties CreateDefaultHatchFill()
		{
			// Black backward-diagonal hatch on a transparent background.
			return new HatchFillProperties(FillStyle.Hatch, Color.Black, HatchStyle.BackwardDiagonal) { BackColor = Color.Transparent };
		}

		public override bool Dissolve
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Moves the contour and the element out of the saved group frame and into the group's
		/// current frame, each by the inverse of the old matrix and then the new one.
		/// </summary>
		public override void AfterGroupsElementDocInserted()
		{
			Contour.Transform(parentGroup.SavedGroup.Transformation.Inverse());
			Contour.Transform(parentGroup.Transformation.Matrix);
			Transform(parentGroup.SavedGroup.Transformation.Inverse(), false);
			Transform(parentGroup.Transformation.Matrix, false);
			// Every floor on the active foil whose contour contains this floor's contour center
			// takes over this floor's properties but keeps its own outline. Each is taken out of
			// the views during the update and re-inserted afterwards.
			foreach (BaseFloor bs in Application.ActiveDocument.FindBaseObjectsByType<BaseFloor>(false, null, true))
			{
				if (Application.ActiveFoil.BaseObjectList.Contains(bs))
				{
					if (bs.Contour.IsPointInside(Contour.GetCenter()))
					{
						bool flag1 = bs.InitializeUpdate();
						bs.Document.ViewManRemove(bs, false);
						Poly2 savedContour = new Poly2(bs.Contour);
						FloorProps.CopyValuesTo(bs.FloorProps);
						bs.Contour.CopyValuesFrom(savedContour);
						bs.FloorProps.Materials.UpdateVisuMaterials(bs.visualizationMaterials);
						bs.FinalizeUpdate(flag1);
						bs.Document.ViewManInsert(bs, false);
					}
				}
			}
		}
	}
}
