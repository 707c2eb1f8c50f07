/*
 * Models a solar plant placed on a roof crease. The constructor copies matching property objects
 * into objectProps. From the crease surfaces, the class derives a plant area and hole outlines,
 * lays panel modules out on a grid inside them, and builds one group scene node holding cloned
 * panel, profile, clamp, shim and roof-hook nodes, plus 2D outlines for plan views. The usual path
 * is UpdateSolarPlant, then ConstructSolidGeometry, then Rebuild. Rebuild refreshes the rafter
 * axes, area and holes, computes the grid and mounting result, then places panels and hardware;
 * UpdateTransformation finally positions the group through GetFinalTransformation. An optional
 * extended properties object, found by its runtime type, is consulted at several steps. Every
 * move, rotation, mirror or transform re-attaches the plant to the crease under its origin.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Drawing;
using System.Text;
using Brivelin.CyCore;
using Brivelin.CyCore.Serialization;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.UndoRedo;
using Brivelin.CyCore.Hatchures;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Export;
using Brivelin.CyCore.Graphics3D;
using Brivelin.CyCore.PlugIn;
using Brivelin.CyCore.V2D;
using Brivelin.CyMath;
using Brivelin.CyMath.Collections;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using Brivelin.PrilaZo.IO;
using Brivelin.CyGUI.Base;
using Brivelin.CyAEC.Elements.Roof;
using Brivelin.CyAEC.Elements.RoofPanels;
using Brivelin.CyVisu.Public;
using Brivelin.CyVisu.Files;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.MaterialTypes;
using Brivelin.CySolid;
using Brivelin.CySolid.Collections;
using Brivelin.CyRoof;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using System.Windows.Forms;
using System.Linq;
using Application = Brivelin.CyCore.Application;
using Cursor = Brivelin.CyCore.Cursors.Cursor;
using ObjBehaviorFlags = Brivelin.CyCore.V2D.V2DObjectBehaviorFlags;

namespace Brivelin.CyAEC.Elements
{
	/// <summary>
	/// BaseSolarPlant
	/// </summary>
	[Serializable]
	[ClassVersionAttribute(13)]
	public class BaseSolarPlant : BaseRoofPanel, IReshapeable, ICustomTaskProvider, ISolidCursorProvider, IPartsListProvider
	{
		// Cached Data
		private Poly3			plantArea;
		/// <summary>
		/// Rebuilt by CalculatePlantHoles from crease openings and roof window outlines, with the
		/// contents of userPlantHoles appended last.
		/// </summary>
		private Poly3List		plantHoles;			// Includes OpeningHoles & UserHoles
		private Poly3List		userPlantHoles;		// Only UserHoles
		/// <summary>
		/// Holds one rectangle per placed module in the plant's local frame; AddOnElement refills
		/// it on every rebuild and Insert2DRep draws it in top and custom views.
		/// </summary>
		private readonly Poly3ExList elementRep = new Poly3ExList();
		/// <summary>
		/// Set by Reshape; while true, Rebuild keeps the reshaped plantArea instead of deriving it
		/// again from the crease surfaces.
		/// </summary>
		private bool			userSized		= false;

		// Visualization Data
		private ISceneNode		elementNode;		// Set by user
		/// <summary>
		/// The clamp, shim and hook nodes are templates: BuildMountingGeometry clones them per
		/// position, and the templates themselves are never added to the visualization node.
		/// </summary>
		private ISceneNode		endClampNode;		// Resolved from Mounting Construction
		private ISceneNode		midClampNode;		// Resolved from Mounting Construction
		private ISceneNode		railClampNode;		// Resolved from Mounting Construction
		private ISceneNode		shimNode;			// Resolved from Mounting Construction
		private ISceneNode		roofHookNode;		// Resolved from Mounting Construction
		/// <summary>
		/// Captured in Insert3DRep from the view's sub type 0 visibility; AddOnElement reads it and
		/// skips cloning panel nodes when false, but still fills elementRep.
		/// </summary>
		private bool			isElementVisible = true;

		/// <summary>
		/// The reference never changes; CreateRafterAxes clears and refills the contents, which are
		/// then passed to the property and extended-property computations in Rebuild.
		/// </summary>
		private readonly Line3List	rafterAxes;				// Cached rafter axes of parent roof crease

		// Visualization Data
		private IMaterial		anchorMat;
		/// <summary>
		/// Built once for the type; Insert2DRep copies it and translates the copy to each anchor
		/// position.
		/// </summary>
		private static readonly Line2List anchorLines = CreateAnchorSymbol();
		/// <summary>
		/// Read once from the application's unit settings, at index 1, when the type initializes;
		/// FormatLength falls back to a plain metre format if it is null.
		/// </summary>
		private static readonly Unit	unit = Application.Settings.Unit.Units[1];

		/// <summary>
		/// Runtime type of the first IExtendedPlantProperties in objectProps; ExtendedProps looks
		/// the object up by this type, so it must be refreshed whenever the property list changes.
		/// </summary>
		private Type			extendedType = null;
		/// <summary>
		/// Static, so a single builder reference is shared by every plant instance.
		/// </summary>
		public static ISolarPlantBuilder SolarPlantbuilder = null;
		/// <summary>
		/// Radius of the anchor symbol circle drawn in 2D views; the cross inside it is sized from
		/// the same value.
		/// </summary>
		private const double cxMountingBorder	= 0.06;
		private const int cSymbolSteps	= 16;

		/// <summary>
		/// World extents of the loaded panel node as read from its file; AddOnElement divides the
		/// panel dimensions by these to scale the template.
		/// </summary>
		protected Vector3	objectSize;

		// Version data, GetObjectData and .ctor
		private const int classVersionID = 13;

		/// <summary>
		/// Passes null as the base insertion parent; the real parent is set only around the initial
		/// geometry update at the end of this constructor.
		/// </summary>
		public BaseSolarPlant(Document doc, AECElement insertionParent, Transform3D transformation, Vector3 referenceNormal,
							  IList propsList, bool previewObject) :
									base(doc, null, transformation, referenceNormal)
		{
			// Stamped first, so that later serialization writes the current version.
			ObjectVersion = classVersionID;

			// Set Properties
			Type myType = typeof(BaseSolarPlant);
			// Only properties whose base object type is exactly BaseSolarPlant and whose sub type
			// is 0 are taken; every other entry in the list is ignored.
			foreach(object obj in propsList)
			{
				BaseProperties props = obj as BaseProperties;
				if(props != null && props.BaseObjectType == myType && props.BaseObjectSubType == 0)
				{
					// Preview objects share the caller's property instances; real objects get
					// clones, so later edits do not alter the list's originals.
					objectProps.Add(previewObject ? props : (BaseProperties)props.Clone());
				}
			}

			// Initialization
			anchorMat = CreateMat();
			// Must exist before the parent is set, because OnParentChanged can reach
			// SetParentRoofCrease and CreateRafterAxes, which clear this list.
			rafterAxes = new Line3List();
			// Runs before any geometry work so that ExtendedProps resolves during the first
			// update.
			DetermineExtendedProperties();

			// Set geometry
			SetInsertionParent(insertionParent);
			// While the insertion parent is set, OnParentChanged can validate the crease, and
			// UpdateSolarPlant loads all files and builds the geometry; the parent is then cleared
			// again.
			OnParentChanged();
			UpdateSolarPlant(true, true, true, false);
			SetInsertionParent(null);
		}

		/// <summary>
		/// Copy Constructor
		/// </summary>
		public BaseSolarPlant(BaseSolarPlant source) : base(source)
		{
			// Polygons are deep-copied. A null area stays null, while null hole or axis lists
			// become empty lists, so the copy always has non-null lists.
			plantArea		= source.plantArea != null?		new Poly3(source.plantArea): null;
			plantHoles		= source.plantHoles != null?	new Poly3List(source.plantHoles): new Poly3List();
			userPlantHoles	= source.userPlantHoles != null? new Poly3List(source.userPlantHoles): new Poly3List();
			// CloneNode stamps each copied node with this object's GUID and marks it selectable
			// and dispose-locked.
			elementNode		 = CloneNode(source.elementNode);
			endClampNode	 = CloneNode(source.endClampNode);
			midClampNode	 = CloneNode(source.midClampNode);
			railClampNode	 = CloneNode(source.railClampNode);
			shimNode		 = CloneNode(source.shimNode);
			roofHookNode	 = CloneNode(source.roofHookNode);
			rafterAxes = source.rafterAxes != null? new Line3List(source.rafterAxes) : new Line3List();
			// Rebuilds visualizationMaterials from the cloned template nodes, so the copy does not
			// reference the source's material list.
			UpdateVisualizationList(); // contains also dublicated nodes

			// Cloned so that scaling based on this vector in the copy cannot change the source's
			// vector.
			if(source.objectSize != null)
				objectSize = (Vector3)source.objectSize.Clone();
			else
				objectSize = null;

			// Visualization Data
			anchorMat = source.anchorMat.Clone(false);
			userSized = source.userSized;

			// Recomputed from the copied property list so that ExtendedProps resolves against this
			// object's own instances.
			DetermineExtendedProperties();
		}

		/// <summary>
		/// Deserialization Constructor
		/// </summary>
		public BaseSolarPlant(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Fields are read by stream version: 10 adds area and holes, 11 rafter axes, 12 user
			// holes, and 13 userSized. Older streams leave the later fields at their defaults.
			try
			{
				if(ObjectVersion >= 10)
				{
					plantArea = (Poly3)info.GetValue("plantArea", typeof(Poly3));
					plantHoles = (Poly3List)info.GetValue("plantHoles", typeof(Poly3List));
				}
				if(ObjectVersion >= 11)
				{
					rafterAxes = (Line3List)info.GetValue("rafterAxes", typeof(Line3List));
				}
				if(ObjectVersion >= 12)
				{
					userPlantHoles = (Poly3List)info.GetValue("userPlantHoles", typeof(Poly3List));
				}
				if(ObjectVersion >= 13)
				{
					userSized = info.GetBoolean("userSized");
				}
			}
			catch(Exception exc)
			{
				// A failed read is logged, and whatever was read so far is kept; the null lists
				// are replaced just below.
				Logging.Log(this, exc);
			}

			// After deserialization none of the three lists is null; plantArea may still be null
			// and is derived later.
			if(plantHoles == null)
				plantHoles = new Poly3List();
			if(userPlantHoles == null)
				userPlantHoles = new Poly3List();
			if(rafterAxes == null)
				rafterAxes = new Line3List();
		}

		/// <summary>
		/// Runs after property data is applied. Extended properties are synchronized first; a
		/// missing reason triggers a full reload, Accepted reloads everything, Preview only
		/// rebuilds geometry, and any other reason does nothing further.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData (eventArgs);

			IExtendedPlantProperties extendedProps = ExtendedProps;
			if(extendedProps != null)
			{
				extendedProps.UpdateProperties(PanelProps, PlantProps, true);
			}

			if(eventArgs == null || eventArgs.EventArgs == null)
			{
				UpdateSolarPlant(true, true, true, false);
				return;
			}

			switch(eventArgs.EventArgs.Reason)
			{
			case DialogChangeReason.Accepted:
				UpdateSolarPlant(true, true, true, false);
				break;
			case DialogChangeReason.Preview:
				// Preview keeps the already loaded element and mounting nodes and only rebuilds
				// geometry.
				UpdateSolarPlant(false, false, true, false);
				break;
			}
		}

		/// <summary>
		/// Inserts the representation in a 2D ViewMan
		/// </summary>
		/// <param name="viewMan"></param>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			// Draws nothing when the plant has no plant properties.
			BaseSolarPlantProperties plantProps = PlantProps;
			if(plantProps == null) return;

			// An exclusion entry for this type; its flag 0 decides, below, whether outlines or the
			// mesh are drawn.
			VisibilitySubType found = viewMan.ViewVisibilities.ExcludedSubTypes.Find(
				m => m.BaseObjectType == typeof(BaseSolarPlant));
			// worldMatrix maps the plant's local frame to world. Custom views get the area and
			// holes mapped back into the local frame by its inverse, matching elementRep, which
			// stays local there.
			Matrix4 worldMatrix = GetFinalTransformation(PanelProps, false, false);
			Matrix4 viewManMatrix = worldMatrix.Inverse();
			if(viewMan is ViewManCustom)
			{
				if(plantArea != null)
				{
					Poly3 poly = new Poly3(plantArea);
					poly.Transform(viewManMatrix);
					viewMan.InsertPoly3(this, poly, plantProps.AreaLineProps, plantProps.AreaFillProps, ObjBehaviorFlags.Default);
				}
				foreach(Poly3 hole in plantHoles)
				{
					Poly3 dup = new Poly3(hole);
					dup.Transform(viewManMatrix);
					viewMan.InsertPoly3(this, dup, plantProps.HoleLineProps, plantProps.HoleFillProps, ObjBehaviorFlags.Default);
				}
			}
			else
			{
				// Non-custom views receive the cached area and holes in world coordinates
				// unchanged.
				viewMan.InsertPoly3(this, plantArea, plantProps.AreaLineProps, plantProps.AreaFillProps, ObjBehaviorFlags.Default);
				if(plantHoles != null)
				{
					foreach(Poly3 hole in plantHoles)
					{
						viewMan.InsertPoly3(this, hole, plantProps.HoleLineProps, plantProps.HoleFillProps, ObjBehaviorFlags.Default);
					}
				}
			}

			ISceneNode visObj = GetVisualizationObject();

			if((viewMan is ViewManTopView) || (viewMan is ViewManCustom))
			{
				// Outlines are drawn when there are module outlines and no exclusion entry, or
				// when an exclusion entry exists with flag 0 cleared; otherwise the mesh fallback
				// below is used.
				if((elementRep.Count > 0 && found == null) || (found != null && !found.Flags[0]))
				{
					// Custom views keep local coordinates, so the identity is used; top views need
					// the world matrix.
					Matrix4 elementMatrix = viewMan is ViewManCustom? Matrix4.identityMatrix: worldMatrix;

					if(IsSubTypeVisible(0))
					{
						// Transforms a copy so that the cached local outlines in elementRep are
						// not altered.
						Poly3ExList polyList = elementRep.Copy();
						foreach(Poly3Ex polyEx in polyList)
						{
							polyEx.Transform(elementMatrix);
						}
						
						viewMan.InsertPoly3ExList(this, polyList, plantProps.ElementLineProps, plantProps.ElementFillProps, ObjBehaviorFlags.Default);
					}

					// The capacity is the total of the three axis lists; the horizontal, lower
					// horizontal and vertical profile axes are copied, then transformed together.
					Line3List mountingLines = new Line3List(plantProps.MountingResult.ProfileAxesH.Count + 
						plantProps.MountingResult.ProfileAxesV.Count + plantProps.MountingResult.ProfileAxesHLower.Count);
					mountingLines.AddRange(plantProps.MountingResult.ProfileAxesH.Copy());
					mountingLines.AddRange(plantProps.MountingResult.ProfileAxesHLower.Copy());
					mountingLines.AddRange(plantProps.MountingResult.ProfileAxesV.Copy());
					mountingLines.Transform(elementMatrix);

					Line2List lines = new Line2List();
					foreach(Line3 line in mountingLines)
					{
						// WCtoViewManC maps each world endpoint into view coordinates before the
						// line is reduced to 2D.
						Line2 line2 = new Line2(viewMan.WCtoViewManC(line));
						lines.Add(line2);
					}

					if(lines.Count > 0)
					{
						V2DMultiLines mLines = new V2DMultiLines(lines, plantProps.MountingLineProps, ObjBehaviorFlags.Default);
						viewMan.InsertV2DObject(this, mLines);
					}

					lines = new Line2List();
					// Each anchor gets its own copy of the circle-and-cross symbol, translated to
					// the anchor's projected position.
					foreach(Vector3 center in plantProps.MountingResult.AnchorPositions)
					{
						Line2List dup = anchorLines.Copy();
						Vector3 pos = center.Transformed(elementMatrix);
						dup.Translate(new Vector2(viewMan.WCtoViewManC(pos)));
						lines.AddRange(dup);
					}

					if(lines.Count > 0)
					{
						V2DMultiLines mLines = new V2DMultiLines(lines, plantProps.AnchorLineProps, ObjBehaviorFlags.Default);
						viewMan.InsertV2DObject(this, mLines);
					}

				}
				else if(visObj != null && visObj.ChildCount > 0)
				{
					// Fallback that draws the whole 3D group as a mesh, projected with the inverse
					// of the view transform.
					Matrix4 meshMatrix = viewMan.Transform.Inverse();
					V2DMeshObject mesh = new V2DMeshObject(visualizationObject, visualizationObject.GetWorldPosition(),
						meshMatrix, BMeshObject.MeshLineProps, ObjBehaviorFlags.Default, 
						viewMan.RepresentationFlags);
					viewMan.InsertV2DObject(this, mesh);
				}
			}
			else if((viewMan is ViewManSection) && visObj != null && visObj.ChildCount > 0)
			{
				// Section views cut the mesh and use an empty hatch fill.
				ViewManSection viewManSection = viewMan as ViewManSection;
				viewManSection.InsertMeshObject(this, visualizationObject, BMeshObject.MeshLineProps, HatchFillProperties.Empty, ObjBehaviorFlags.Default);
			}
		}

		/// <summary>
		/// Inserts the representation in a 3D ViewMan
		/// </summary>
		/// <param name="viewMan">..</param>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
			// Only mutator visibility is checked here; sub type visibility is handled below and in
			// the rebuild.
			if(IsInvisibleByMutator()) return; // use IsInvisibleByMutator to get simpler version, that is only considers mutator visiblity

			// Stored for the next AddOnElement run; changing it does not rebuild the nodes already
			// in the group.
			isElementVisible = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 0);
			try
			{
				ISceneNode visObj = GetVisualizationObject();
				if(visObj != null)
				{
					// Mirrors the object's selection and highlight state onto the node before
					// handing it to the view.
					visObj.Selected = objectSelected;
					visObj.Highlighted = objectHighlighted;
					viewMan.InsertVisualizationObject(this, visObj);
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc);
			}
		}

		public override ObjectToolTipInfo GetToolTipInfo()
		{
			ObjectToolTipInfo toolTipInfo = null;
			// Tooltip text comes from an info chunk in the element file; without one, or if it is
			// empty, the base tooltip is used, and a mounting summary is appended when a mounting
			// construction exists.
			if(elementNode != null && elementNode.NonVisualChunks != null)
			{
				foreach(FileChunk chunk in elementNode.NonVisualChunks)
				{
					if(chunk.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_INFO)
					{
						CygFileInfo info = CygFile.DecodeInfoChunk(chunk);
						if(info != null)
						{
							toolTipInfo = new ObjectToolTipInfo();
							toolTipInfo.ToolTipTitle = info.ToolTipTitle;
							toolTipInfo.ToolTipText = info.ToolTipText;
							if(info.ToolTipImage != null)
							{
								// The image is cloned because the info object is disposed right
								// after.
								toolTipInfo.ToolTipImage = (Image)info.ToolTipImage.Clone();
								info.Dispose();
							}
						}
					}
				}
			}
			if(toolTipInfo == null || toolTipInfo.IsEmpty)
			{
				toolTipInfo = base.GetToolTipInfo ();
			}

			BaseSolarPlantProperties plantProps = PlantProps;
			if(plantProps != null && plantProps.MountingData.HasMountingConstruction)
			{
				// Two leading line breaks separate the summary from the base text; the object
				// name, when set, is followed by a blank line.
				StringBuilder sb = new StringBuilder("<br/>");
				sb.Append("<br/>");
				if(!string.IsNullOrEmpty(plantProps.ObjectName))
				{
					sb.Append(plantProps.ObjectName);
					sb.Append("<br/>");
					sb.Append("<br/>");
				}
				
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatProfileH"), 
										  FormatLength(plantProps.MountingResult.TotalProfileLengthH)));
				sb.Append("<br/>");
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatProfileV"),
										  FormatLength(plantProps.MountingResult.TotalProfileLengthV)));
				sb.Append("<br/>");
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatRoofHooks"),
										  plantProps.MountingResult.AnchorPositions.Count));
				sb.Append("<br/>");
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatEndClamps"),
										  plantProps.MountingResult.EndClampPositions.Count));
				sb.Append("<br/>");
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatMidClamps"),
										  plantProps.MountingResult.MidClampPositions.Count));
				sb.Append("<br/>");
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatRailClamps"),
										  plantProps.MountingResult.RailClampPositions.Count));
				sb.Append("<br/>");
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatModules"),
										  plantProps.GetNumberOfModules()));
				sb.Append("<br/>");
				// Peak power is per-module PeakPower times the module count, divided by 1000; for
				// example, 300 with 20 modules shows 6.
				sb.Append(string.Format(ResourceHelper.GetString("strMountingFormatPeakPower"),
										  (PanelProps.PeakPower * plantProps.GetNumberOfModules() / 1000.0)));

				toolTipInfo.ToolTipText += sb.ToString();
			}

			return toolTipInfo;
		}

		public override Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
		{
			return new CursorBaseObject(tool, this, refPoint);
		}

		/// <summary>
		/// The undo entry stores the whole root element, not just this plant, under the singular
		/// type name.
		/// </summary>
		protected override void InitializeUpdateUndo()
		{
			if(objectDocument != null && objectDocument.DocUndoManager != null)
			{
				AECElement aecRoot = GetRoot();
				objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.Children, GetTypeName(TypeNameCase.Singular));
				objectDocument.DocUndoManager.AddElement(aecRoot);
			}
		}

		/// <summary>
		/// Translates the Instance
		/// </summary>
		/// <param name="translation">Translation Vector</param>
		/// <param name="createUndoEntry">Flag</param>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// If ValidateRoofCrease detected a crease change, it has already rebuilt and replaced
			// visualizationObject, so the update is done only when the node is unchanged; extended
			// properties are then told the plant changed.
			base.Move(translation, createUndoEntry);

			ISceneNode oldNode = visualizationObject;
			this.ValidateRoofCrease();
			if(oldNode == visualizationObject) // visualizationObject not changed in ValidateRoofCrease
			{
				UpdateSolarPlant(false, false, true, false);
				if(ExtendedProps != null)
					ExtendedProps.PlantChanged();
			}
		}

		/// <summary>
		/// Rotates the Instance
		/// </summary>
		/// <param name="center"></param>
		/// <param name="axis"></param>
		/// <param name="angle"></param>
		/// <param name="createUndoEntry"></param>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			// After any rotation, mirror or transform, ValidateRoofCrease re-picks the crease
			// under the origin and rebuilds if the crease or its normal changed.
			base.Rotate(center, axis, angle, createUndoEntry);
			ValidateRoofCrease();
		}

		/// <summary>
		/// Mirrors the Instance (by axis)
		/// </summary>
		/// <param name="center"></param>
		/// <param name="axis"></param>
		/// <param name="createUndoEntry">Flag</param>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			base.Mirror(center, axis, createUndoEntry);
			ValidateRoofCrease();
		}

		/// <summary>
		/// Mirrors the Instance (by plane)
		/// </summary>
		/// <param name="plane"></param>
		/// <param name="createUndoEntry">Flag</param>
		public override void Mirror(Plane plane, bool createUndoEntry)
		{
			base.Mirror(plane, createUndoEntry);
			ValidateRoofCrease();
		}

		/// <summary>
		/// Transforms the Instance
		/// </summary>
		/// <param name="matrix">Transformation Matrix</param>
		/// <param name="createUndoEntry">Flag</param>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);
			ValidateRoofCrease();
		}

		/// <summary>
		/// Reshapes the Instance
		/// </summary>
		/// <param name="reshapeData">New Bounding Shape</param>
		/// <param name="createUndoEntry">Flag</param>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			// The reshaped outline arrives flat; each point's z is restored from the reference
			// plane. The area is updated in place when it exists, and userSized makes later
			// rebuilds keep it.
			base.Reshape(reshapeData, createUndoEntry);
			if(reshapeData != null && reshapeData.newGeo != null)
			{
				Poly3 newGeo = reshapeData.newGeo as Poly3;
				if(newGeo != null)
				{
					Plane refPlane = GetRefPlane();
					foreach(Vector3 point in newGeo.Points)
						point.z = refPlane.GetZHeightAt(point.x, point.y);

					if(plantArea == null)
						plantArea = new Poly3(newGeo);
					else
						plantArea.CopyValuesFrom(newGeo);

					userSized = true;
					UpdateSolarPlant(false, false, true, false);
				}
			}
		}

		/// <summary>
		/// A clone gets a new GUID, and its group node is relabelled to match; CloneUndo below
		/// keeps the GUID so undo restores the same identity.
		/// </summary>
		public override object Clone()
		{
			BaseSolarPlant retVal = new BaseSolarPlant(this);
			retVal.objectGuid = System.Guid.NewGuid();
			if(retVal.visualizationObject != null)
				retVal.visualizationObject.GUID = retVal.objectGuid;
			return retVal;
		}

		public override object CloneUndo()
		{
			return new BaseSolarPlant(this);
		}

		/// <summary>
		/// Serialization Method
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Stamped before the base writes, so the stored version matches the fields added
			// below.
			ObjectVersion = classVersionID;
			base.GetObjectData(info, context);

			info.AddValue("plantArea", plantArea);
			info.AddValue("plantHoles", plantHoles);
			info.AddValue("rafterAxes", rafterAxes);
			info.AddValue("userPlantHoles", userPlantHoles);
			//deserialization userSized defaults to false
			//this assumes that false results in the same behaviour as objects before userSized was serialized
			info.AddValue("userSized", userSized);
		}

		/// <summary>
		/// Returns Localized String of ObjectType
		/// </summary>
		/// <param name="nameCase">Plural, Singular, Genitive, ... </param>
		/// <returns>String representation of ObjectType.</returns>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch(nameCase)
			{
				case TypeNameCase.Plural:
					return ResourceHelper.GetString("strSolarPlantPlural");
				case TypeNameCase.Genitive:
					return ResourceHelper.GetString("strSolarPlantGenitive");
				default:
					return ResourceHelper.GetString("strSolarPlantSingular");
			}
		}

		/// <summary>
		/// Add Specific Dialog Pages to ok Dialog
		/// </summary>
		/// <param name="args"></param>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			// A null argument yields no pages; otherwise the pages are added and the dialog uses
			// default preview event handling.
			if(args == null) return null;
			IList pages = AddDialogPages(args);
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.Default;
			return pages;
		}

		/// <summary>
		/// Forces a full reload and rebuild before returning the node.
		/// </summary>
		public override ISceneNode CreateVisualizationObject()
		{
			UpdateSolarPlant(true, true, true, false);
			return GetVisualizationObject();
		}

		/// <summary>
		/// Visualization Object
		/// </summary>
		public override ISceneNode GetVisualizationObject()
		{
			// Builds lazily: the group is rebuilt and positioned only when none exists. Any
			// failure is logged and returns null.
			try 
			{
				if(visualizationObject == null)
				{
					Rebuild();
					UpdateTransformation();
				}
				return visualizationObject;
			} 
			catch (Exception exc) 
			{
				Logging.Log(null, exc);
				return null;
			}
		}

		/// <summary>
		/// The base runs first; Rebuild then replaces the group node, and UpdateTransformation
		/// places it.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			base.ConstructSolidGeometry ();
			Rebuild();
			UpdateTransformation();
		}

		public override void TransformedTree()
		{
			// Selection and foil are read before the tree is removed from the document; they are
			// used to reinsert it and restore selection.
			bool isSelected = IsSelected;
			BFoil foil = Foil;
			Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
			object updateData = Tree.GetUpdateData(TreeMutationReason.Transformed);
			Tree.RebuildTree(updateData);
			Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil);
			if(isSelected)
				IsSelected = true;
		}

		public override void InitDelegates(TreeMutationReason reason)
		{
			// Under a roof, every reason other than Default hands update and rebuild delegates to
			// the roof, while undo, transformed and update-data delegates stay on this plant.
			AECRoofElement roof = Parent as AECRoofElement;
			if(roof == null)
			{
				base.InitDelegates(reason);
				return;
			}

			switch(reason)
			{
			case TreeMutationReason.Default:
				base.InitDelegates(reason);
				break;
			default:
				Tree.SetUndoEntryDelegate  = this;
				Tree.SetUpdateDelegates	   = roof;
				Tree.SetRebuildDelegates   = roof;
				Tree.SetTransformedTreeDelegate = this;
				Tree.SetGetUpdateDataDelegate = this;
				break;
			}
		}

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		#region IAECRoofPanel

		public override BaseRoofPanelProperties RoofPanelProps
		{
			// The panel properties object is returned as the roof panel properties.
			get { return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseRoofPanelProperties; }
		}

		public override RoofPanelRepresentationProperties RepresentationProps
		{
			get { return null; }
		}

		/// <summary>
		/// Width, height and depth are all derived from the plant and panel properties; their
		/// setters ignore assignments.
		/// </summary>
		public override double Width
		{
			get
			{
				BaseSolarPlantProperties plantProps = PlantProps;
				if(plantProps == null) return 0.0;
				return plantProps.GetPlantWidth(PanelProps, true);
			}
			set {}	// width of solar plant is calculated and can NOT be changed
		}

		public override double Height
		{
			get
			{
				BaseSolarPlantProperties plantProps = PlantProps;
				if(plantProps == null) return 0.0;
				return plantProps.GetPlantHeight(PanelProps, true);
			}
			set {}	// height of solar plant is calculated and can NOT be changed
		}

		public override double Depth
		{
			get
			{
				BaseSolarPlantProperties plantProps = PlantProps;
				if(plantProps == null) return 0.0;
				return plantProps.GetPlantDepth(PanelProps);
			}
			set {}	// depth of solar plant is calculated and can NOT be changed
		}

		/// <summary>
		/// Returns the holes mapped into the plant's local frame by the inverse final
		/// transformation, then reduced to 2D polygons.
		/// </summary>
		public Poly2List GetHoles2()
		{
			Matrix4 m4 = GetFinalTransformation(PanelProps, false, false).Inverse();
			new Poly3(plantArea).Transform(m4);
			Poly3List p3List = plantHoles.Copy();
			p3List.Transform(m4);
			return new Poly2List(p3List);
		}

		#endregion IAECRoofPanel

		/// <summary>
		/// Index 0 of visualizationMaterials is the anchor material, because
		/// UpdateVisualizationList adds it first.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			anchorMat = visualizationMaterials.Count > 0? visualizationMaterials[0] as IMaterial: null;

			// update extended properties object reference for operation after copy and paste or undo
			this.DetermineExtendedProperties();
			// Extended properties are re-resolved and synchronized, so after paste or undo they
			// refer to this object's property instances.
			IExtendedPlantProperties extendedProps = ExtendedProps;
			if(extendedProps != null)
			{
				extendedProps.UpdateProperties(PanelProps, PlantProps, true);
			}
		}

		/// <summary>
		/// Runs once per reconstruction. Parent validation comes before reloading all files; with
		/// constructSolidGeometry false, UpdateSolarPlant only updates the transformation.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			if(reconstructedSolidGeometry) return;

			OnParentChanged();
			UpdateSolarPlant(true, true, false, true);
			base.OnReconstructSolidGeometry();
		}

		public override void OnParentChanged()
		{
			base.OnParentChanged();
			if(autoValidateRoofCrease)
				ValidateRoofCrease();
		}

		/// <summary>
		/// Looks for a roof or dormer under the plant's origin in the active geometry view, on the
		/// plant's foil. It re-parents and returns true only when a different roof is found.
		/// </summary>
		protected override bool ValidateParent()
		{
			// suche rooftype
			IAECElement oldParent = Parent;
			Vector3 thisPos = this.transformation.ExtractTranslate();
			AECRoofElement newParent = null;
			ObjectDetectionArgs detectionArgs = new ObjectDetectionArgs();
			detectionArgs.IncludeTypes.Add(typeof(BaseRoof));
			detectionArgs.IncludeTypes.Add(typeof(BaseDormer));
			detectionArgs.ActiveFoil = objectFoil;
			IViewMapGeo geoView = (Application.ActiveViewMap as IViewMapGeo);
			if(geoView != null)
				newParent = geoView.ObjectUnderCursor(thisPos, detectionArgs) as AECRoofElement;
			if(oldParent != newParent && newParent != null)
			{
				newParent.AddChildElement(this, false);
				return true;
			}

			return false;
		}

		public override void SetParentRoofCrease(RoofCrease roofCrease)
		{
			base.SetParentRoofCrease(roofCrease);

			// During reconstruction the deserialized rafter axes are kept; otherwise they are
			// cleared before the crease is applied.
			if(!reconstructedSolidGeometry)
				rafterAxes.Clear();

			if(roofCrease == null)
				return;

			// A non-null crease causes rafter axes, plant area and holes to be recomputed in that
			// order.
			CreateRafterAxes();

			CalculatePlantArea();

			CalculatePlantHoles();
		}

		public override void OnParentRebuilt()
		{
			base.OnParentRebuilt();
			OnParentChanged();
		}

		/// <summary>
		/// The plane has normal refNormal and passes through the origin shifted by
		/// parentDepthOffset against refNormal; ReshapePlane uses the base plane instead.
		/// </summary>
		public override Plane GetRefPlane()
		{
			Vector3 org = transformation.ExtractTranslate();
			Vector3 offsetDir = refNormal * -parentDepthOffset;
			org.Translate(offsetDir);
			return new Plane(refNormal, org);
		}

		#region IReshapeable Members

		/// <summary>
		/// Sind aktuelle Änderungen zu den Modification-Flags hinzu erlaubt?
		/// </summary>
		/// <param name="modification">Änderung am Objekt</param>
		/// <returns>True, wenn Änderung möglich ist.</returns>
		public bool IsModifiableBy(ReshapeModifications modification)
		{
			return true;
		}

		/// <summary>
		/// Returns a copy with every z set to 0; Reshape lifts the points back onto the reference
		/// plane.
		/// </summary>
		public IGeo3D GeometricData
		{
			get
			{
				if(plantArea == null) return null;
				Poly3 retVal = new Poly3(plantArea);
				foreach(Vector3 point in retVal.Points)
					point.z = 0.0;
				return retVal;
			}
		}

		public Plane ReshapePlane
		{
			get
			{
				return base.GetRefPlane();
			}
		}

		public bool IsReshapeableNumeric
		{
			get { return false; }  // rectangle may only be changed by Mutator!
		}

		public AllowedReshapeViews AllowedViews
		{
			get
			{
				return AllowedReshapeViews.TopViews;
			}
			set { }
		}
		#endregion

		#region ICustomTaskProvider Members

		/// <summary>
		/// Null input throws. Tasks are offered only while the plant is selected, and the profile
		/// plan entry only when the extended properties allow it; the return value tells whether
		/// tasks were added.
		/// </summary>
		public bool AddCustomTasks(Brivelin.CyCore.Collections.CustomTaskList customTasks)
		{
			if(customTasks == null)
				throw new BaseArgumentNullException("customTasks");
			if(IsSelected)
			{
				customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuDeleteSolarPanel"),
					new EventHandler(OnDeleteSolarPanelElement), Shortcut.None));

				if(ExtendedProps != null && ExtendedProps.AllowContextProfilePlan)
				{
					customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuCreateProfileLayoutPlan"),
						new EventHandler(OnProfileLayoutPlan), Shortcut.None));
				}
				return true;
			}
			return false;
		}

		#endregion

		#region IProductSolidCreator Members

		/// <summary>
		/// Builds a box from two plant-sized rectangles, created with the negative and positive
		/// plant depth, both placed by the final transformation including half the panel depth.
		/// </summary>
		public Solid CreateSolid()
		{
			BaseSolarPlantProperties plantProps = PlantProps;
			BaseSolarPanelProperties panelProps = PanelProps;
			if(plantProps == null || panelProps == null)
				return null;
			Poly3 boxFaceFront = Poly3.CreateShapeRectangular(plantProps.GetPlantWidth(panelProps, true), 
				plantProps.GetPlantHeight(panelProps, true), -plantProps.GetPlantDepth(panelProps));
			Poly3 boxFaceBack = Poly3.CreateShapeRectangular(plantProps.GetPlantWidth(panelProps, true), 
				plantProps.GetPlantHeight(panelProps, true), plantProps.GetPlantDepth(panelProps));
			Matrix4 finalTransformation = GetFinalTransformation(panelProps, true, false);
			boxFaceFront.Transform(finalTransformation);
			boxFaceBack.Transform(finalTransformation); 
			Solid retVal = new Solid();
			retVal.PolyBox(boxFaceFront, boxFaceBack);
			return retVal;
		}

		#endregion

		[AssignableProperty(typeof(ResourceHelper), "strCommonProps")]
		public BaseSolarPlantProperties PlantProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(BaseSolarPlantProperties)) as BaseSolarPlantProperties;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strElementProps")]
		public BaseSolarPanelProperties PanelProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseSolarPanelProperties;
			}
		}

		/// <summary>
		/// The getter depends on extendedType being current. The setter removes every
		/// IExtendedPlantProperties, adds the new value and refreshes the type.
		/// </summary>
		public IExtendedPlantProperties ExtendedProps
		{
			get
			{
				return objectProps.GetTypedObject(extendedType) as IExtendedPlantProperties;
			}
			set
			{
				for(int i = 0; i < objectProps.Count; ++i)
				{
					BaseProperties bProps = objectProps[i];
					if(bProps is IExtendedPlantProperties)
					{
						objectProps.Remove(bProps);
						// Steps the index back after a removal so the entry that shifted into this
						// slot is not skipped.
						--i;
					}
				}

				objectProps.Add(value as BaseProperties);
				DetermineExtendedProperties();
			}
		}

		public Poly3		PlantArea	{ get { return plantArea; } }
		public Poly3List	PlantHoles	{ get { return plantHoles; } }
		public Poly3List	UserPlantHoles { get { return userPlantHoles; } }
		public Poly3ExList 	ElementRep	{ get { return elementRep;	} }
		public bool			UserSized	{ get { return userSized;	} }
		/// <summary>
		/// Reinit symbols and updates visualization tree
		/// </summary>
		public void UpdateSolarPlant(bool reloadElementFile, bool reloadMountingFiles, bool constructSolidGeometry, bool onReconstructSolidGeometry)
		{
			// The flags choose what is reloaded; the last argument is not read here. Nothing
			// happens without both property objects.
			BaseSolarPanelProperties panelProps = PanelProps;
			BaseSolarPlantProperties plantProps = PlantProps;
			if(panelProps == null || plantProps == null) return;

			if(reloadElementFile)
				LoadNodeFromFileProps(ref elementNode, panelProps.ObjectFile);

			// Fallback chain for the panel node: extended properties may substitute a module and
			// reload it, and if that fails a default file path is assigned and loaded.
			if(elementNode == null)
			{
				if(ExtendedProps != null)
				{
					ExtendedProps.ReplaceMissingModule(panelProps);
					LoadNodeFromFileProps(ref elementNode, panelProps.ObjectFile);
				}

				if(elementNode == null)
				{
					panelProps.ObjectFile = Path.Combine(GlobalConfig.AECPaths.GetDefaultPath(), @"Solar\Flat\76x152.cyg"); // fallback 
					LoadNodeFromFileProps(ref elementNode, panelProps.ObjectFile);
				}
			}

			// Mounting files are reloaded only when a mounting construction exists.
			reloadMountingFiles &= plantProps.MountingData.HasMountingConstruction;
			if(reloadMountingFiles)
			{
				LoadNodeFromFileProps(ref endClampNode, plantProps.MountingData.EndClampFile);
				LoadNodeFromFileProps(ref midClampNode, plantProps.MountingData.MidClampFile);
				LoadNodeFromFileProps(ref railClampNode, plantProps.MountingData.RailClampFile);
				LoadNodeFromFileProps(ref shimNode, plantProps.MountingData.ShimFile);
				LoadNodeFromFileProps(ref roofHookNode, plantProps.MountingData.RoofHookFile);
			}

			// After a panel reload, the contour, symbol, template extents and file info are all
			// refreshed from the new node.
			if(reloadElementFile)
			{
				// IPersistantFootAsset - only symbol files have 2d representations
				panelContour = ReadRoofPanelChunkFromSceneNode(elementNode);
				PersistentSymbol sym = SymbolLoader.ReadSymbolChunkFromSceneNode(elementNode);
				if(sym != null)
					panelSymbol = sym.V2DObjects;

				objectSize = elementNode.GetWorldExtends();
				panelProps.UpdateObjectFileInfoFromSceneNode(elementNode); // could have changed, e.g. while adding solar plant component
			}

			// The material list is rebuilt whenever any node was reloaded, because the materials
			// are extracted from those nodes.
			if(reloadElementFile || reloadMountingFiles)
				UpdateVisualizationList();

			// Either the whole geometry is rebuilt, or only the existing group is repositioned.
			if(constructSolidGeometry)
				ConstructSolidGeometry();
			else
				UpdateTransformation();
		}

		/// <summary>
		/// Creates Vis-Tree
		/// </summary>
		public void Rebuild()
		{
			// Crease-derived data is refreshed first: axes, then the area unless the user sized
			// it, then holes.
			if(parentRoofCrease != null)
			{
				CreateRafterAxes();

				if(!userSized)
					CalculatePlantArea();

				CalculatePlantHoles();
			}

			BaseSolarPlantProperties plantProps = PlantProps;
			BaseSolarPanelProperties panelProps = PanelProps;
			if(plantProps == null || panelProps == null) return;

			IExtendedPlantProperties extendedProps = ExtendedProps;

			// This transformation includes half the panel depth and the depth offset; all grid,
			// mounting and extended computations below use it.
			Matrix4 finalTransformation = GetFinalTransformation(panelProps, true, true);
			if(extendedProps != null)
				extendedProps.BeforeRebuild(rafterAxes, finalTransformation);

			// Delete previous Data
			if(visualizationObject != null)
				DisposeVisualizationObject(true);

			visualizationObject = SceneManager.CreateGroupNode();
			visualizationObject.GUID = objectGuid;

			// When MaxModules is set, the module count is computed before the grid and areas.
			if(plantProps.MaxModules) plantProps.ComputeNumberOfModules(panelProps, plantArea, finalTransformation);
			plantProps.ComputeGridAndAreas(panelProps, plantArea, plantHoles, finalTransformation, rafterAxes, false);

			if(extendedProps != null)
				extendedProps.CheckMountingResult(panelProps, plantProps, rafterAxes, parentDepthOffset, finalTransformation);

			// Panels are placed before the mounting result is computed, by the extended properties
			// when present or else by the plant properties.
			AddOnElement(plantProps, panelProps);
			if(extendedProps != null)
				extendedProps.ComputeMountingResult(panelProps, plantProps, rafterAxes, parentDepthOffset, finalTransformation);
			else
				plantProps.ComputeMountingResult(panelProps, rafterAxes, parentDepthOffset, finalTransformation);

			BuildProfileGeometry(plantProps, panelProps);

			// The finished group is selectable and locked against disposal by views.
			visualizationObject.Selectable = true;
			visualizationObject.LockDispose = true;
		}

		/// <summary>
		/// alculate area poly of solar plant
		/// returns null for invalid planes, that are not in one level
		/// </summary>
		public Plane GetReferencePlane()
		{
			// Computes the area lazily; returns null when it still cannot be derived or is not
			// valid.
			if(plantArea == null)
				CalculatePlantArea();
			if(plantArea == null || !plantArea.IsValid)
				return null;
			return plantArea.GetPolygonPlane();
		}

		public Matrix4 GetTransformation()
		{
			return GetFinalTransformation(PanelProps, false, false);
		}

		/// <summary>
		/// Returns one world-space rectangle per grid field. For example, with width 2.02, panel
		/// width 1.0, DistanceX 0.02 and no offset, the centres are at x -0.51 and 0.51.
		/// </summary>
		public Poly3List GetPanelPolys(bool allGridFields)
		{
			Poly3List retVal = new Poly3List();
			BaseSolarPlantProperties plantProps = PlantProps;
			BaseSolarPanelProperties panelProps = PanelProps;
			if(plantProps == null || panelProps == null)
				return retVal;
			try
			{
				Matrix4 finalTransformation = GetFinalTransformation(panelProps, false, false);
				double width = plantProps.GetPlantWidth(panelProps, false);
				double height = plantProps.GetPlantHeight(panelProps, false);
				double formatWidth = panelProps.Width;
				double formatHeight = panelProps.Height;
				Poly2 poly = Poly2.CreateShapeRectangular(formatWidth, formatHeight);
				Vector2 org = new Vector2();
				for(int i = 0; i < plantProps.CountX; ++i)
				{
					for(int j = 0; j < plantProps.CountY; ++j)
					{
						// With allGridFields false, only fields flagged AutoNoElement are skipped.
						if(allGridFields || !(plantProps.MountingGrid[i, j]).AnyFlagsSet(MountingGridFieldFlags.AutoNoElement))
						{
							org.x = -0.5 * width + formatWidth * (i + 0.5) + (plantProps.DistanceX) * i + plantProps.Offset.x;
							org.y = -0.5 * height + formatHeight * (j + 0.5) + (plantProps.DistanceY) * j + plantProps.Offset.y;
							Poly3 panelField = new Poly3(poly);
							panelField.Translate(org.x, org.y, 0.0);
							panelField.Transform(finalTransformation);
							retVal.Add(panelField);
						}
					}
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc);
			}
			return retVal;
		}

		/// <summary>
		/// Toggle grid field for panel on and off.
		/// </summary>
		/// <param name="pos">Panel Position in World Coordinates</param>
		public bool TogglePanelState(Vector3 pos)
		{
			// The world point is mapped into the plant's local frame to find the grid field; a
			// point outside the grid, or an AutoNoElement field, returns false.
			Vector3 wPos = new Vector3(pos);

			BaseSolarPlantProperties plantProps = PlantProps;
			BaseSolarPanelProperties panelProps = PanelProps;
			if(plantProps == null || panelProps == null)
				return false;
			try
			{
				Matrix4 elementTransformation = GetFinalTransformation(panelProps, false, false).Inverse();
				int i, j;
				Vector3 elementPos = wPos.Transformed(elementTransformation);
				if(!plantProps.GetGridFieldIndex(panelProps, elementPos.x, elementPos.y, out i, out j, false))
					return false;
				if(i < 0 || i >= plantProps.CountX || j < 0 || j >= plantProps.CountY) 
					return false;
				int myFlags = (int)plantProps.MountingGrid[i, j];
				if(myFlags.AnyFlagsSet(MountingGridFieldFlags.AutoNoElement)) 
					return false;
				// Clears the flag when UserNoElement is present and sets it otherwise; nothing is
				// rebuilt here.
				if(myFlags.AnyFlagsSet(MountingGridFieldFlags.UserNoElement))
					FlagSet.RemoveFlag(ref myFlags, 4);
				else
					FlagSet.SetFlag(ref myFlags, 4);
				plantProps.MountingGrid[i, j] = (MountingGridFieldFlags)myFlags;
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Adds the plant to the given roof only when that roof is non-null and differs from the
		/// current parent, then re-validates the crease.
		/// </summary>
		public void SetParentRoof(AECRoofElement parentRoof)
		{
			IAECElement oldParent = Parent;
			Vector3 thisPos = this.transformation.ExtractTranslate();
			ObjectDetectionArgs detectionArgs = new ObjectDetectionArgs();
			detectionArgs.IncludeTypes.Add(typeof(BaseRoof));
			detectionArgs.IncludeTypes.Add(typeof(BaseDormer));
			detectionArgs.ActiveFoil = objectFoil;
			if(oldParent != parentRoof && parentRoof != null)
			{
				parentRoof.AddChildElement(this, false);
			}
			ValidateRoofCrease();
		}

		/// <summary>
		/// CalculateFieldArea
		/// </summary>
		private void CalculatePlantArea()
		{
			// Takes the crease's first surface, raises it by the roof level's z, and moves its
			// edges parallel by minus AreaBorder.
			if(parentRoofCrease == null) return;
			Poly3List list = parentRoofCrease.GetSurfaces();

			if(list == null || list.Count == 0)
				return; // list not existing

			Vector3 fieldElemPos = new Vector3(0, 0, parentRoofCrease.ParentRoofElement.GetLevelZ());
			plantArea = new Poly3(list[0]);
			plantArea.Translate(fieldElemPos);
			plantArea.MoveEdgesParallel(-PlantProps.AreaBorder);
		}

		/// <summary>
		/// CalculateFieldHoles
		/// </summary>
		private void CalculatePlantHoles()
		{
			// Holes come from surfaces without rungs: surface holes other than roof window ones,
			// plus roof window top-view outlines projected onto the crease plane.
			if(parentRoofCrease == null) return;
			Poly3List list = parentRoofCrease.GetSurfaces();
			if(list == null || list.Count == 0)
				return; // list not existing

			Vector3 fieldElemPos = new Vector3(0, 0, parentRoofCrease.ParentRoofElement.GetLevelZ());

			if(plantHoles == null)
				plantHoles = new Poly3List();
			else
				plantHoles.Clear();

			foreach(Poly3 poly in list)
			{
				// Every surface returned by the crease is cast to CyRoofSurface here.
				CyRoofSurface roofSurface = (CyRoofSurface)poly;
				if(roofSurface.Rungs == null && roofSurface.Holes != null)
				{
					foreach(Poly3 hole in roofSurface.Holes)
					{
						CyRoofSurface sf = (CyRoofSurface)hole;
						// Roof window holes are skipped here because the window outlines are added
						// separately below.
						if(sf.Tag is BaseRoofWindow) // don't add holes by RoofWindows
							continue; 
						if(sf != null)
							if(sf.IsValid)
								plantHoles.Add(new Poly3(sf));
					}

					// Gaubenöffnungen hinzufügen
					RoofCrease rc = (roofSurface.Crease != null) && (roofSurface.Crease.CreaseDataReference != null)? roofSurface.Crease.CreaseDataReference as RoofCrease : null;
					if(rc != null && rc.RoofWindowList != null && rc.RoofWindowList.Count > 0)
					{
						Plane rcPlane = ((Poly3)roofSurface).GetPolygonPlane();
						foreach(BaseOpening opening in rc.RoofWindowList)
						{
							BaseRoofWindow item = (BaseRoofWindow)opening;
							Poly3 dupPoly = item.GetTopViewPoly();
							dupPoly.Transform(item.Transformation.Matrix);
							foreach(Vector3 point in dupPoly.Points)
							{
								point.z = rcPlane.GetZHeightAt(point.x, point.y);
							}
							plantHoles.Add(dupPoly);
						}
					}
				}
			}
			// The level shift is applied before user holes are appended, so user holes keep their
			// stored coordinates.
			plantHoles.Translate(fieldElemPos);

			if(userPlantHoles != null)
				plantHoles.AddRange(userPlantHoles);
			else
				userPlantHoles = new Poly3List();
		}

		/// <summary>
		/// Profiles and mounting hardware are built only when sub type 1 is visible in the first 3D
		/// view.
		/// </summary>
		private void BuildProfileGeometry(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			if(plantProps == null || panelProps == null || visualizationObject == null)
				return;

			if(!IsSubTypeVisible(1))
				return;

			Solid pSolid;
			SolidCollList profilGrid = new SolidCollList();
			foreach(Line3 line in plantProps.MountingResult.ProfileAxesV)
			{
				pSolid = plantProps.MountingData.CreateProfileSolid(line, panelProps.Depth, parentDepthOffset, true, false);
				if(pSolid != null)
					profilGrid.Add(pSolid);
			}

			foreach(Line3 line in plantProps.MountingResult.ProfileAxesH)
			{
				pSolid = plantProps.MountingData.CreateProfileSolid(line, panelProps.Depth, parentDepthOffset, false, false);
				if(pSolid != null)
					profilGrid.Add(pSolid);
			}

			foreach(Line3 line in plantProps.MountingResult.ProfileAxesHLower)
			{
				pSolid = plantProps.MountingData.CreateProfileSolid(line, panelProps.Depth, parentDepthOffset, false, true);
				if(pSolid != null)
					profilGrid.Add(pSolid);
			}

			foreach(Solid sd in profilGrid)
			{
				ISceneNode newNode = sd.VisualizationObject(visualizationMaterials);
				visualizationObject.AddChild(newNode);
			}

			BuildMountingGeometry(plantProps, panelProps);

			System.GC.Collect();
		}

		/// <summary>
		/// Indicates if the sub type is visible in the first 3D view of the document.
		/// </summary>
		private bool IsSubTypeVisible(int subType)
		{
			// Uses the first 3D view found; with no document or no 3D view, every sub type counts
			// as visible.
			ViewMan3D viewMan3D = null;
			if(objectDocument != null)
			{
				foreach(IView view in objectDocument.Views)
				{
					viewMan3D = view.ViewMap.ViewMan as ViewMan3D;
					if(viewMan3D != null)
						break;
				}
			}
			return viewMan3D == null || viewMan3D.ViewVisibilities.IsObjectSubTypeVisible(this, subType);
		}

		/// <summary>
		/// Places the panel elements on the grid fields.
		/// </summary>
		private void AddOnElement(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			// The panel template is scaled so its extents match the panel dimensions, with width
			// and height swapped for landscape, then turned 90 degrees about Z if its long side
			// lies the wrong way. For example, a 1.0 by 1.7 template in portrait gets scale 1 and
			// no rotation.
			if(plantProps == null || panelProps == null || visualizationObject == null || plantArea == null) return;

			elementRep.Clear();

			elementNode.TransformControl.Reset();
			if(objectSize != null)
			{
				if(panelProps.Orientation == PanelOrientation.Landscape)
				{
					elementNode.TransformControl.ScaleBy(panelProps.Height / objectSize.x,
											   panelProps.Width / objectSize.y,
											   panelProps.Depth / objectSize.z);
					Vector3 bounds = elementNode.GetWorldExtends();
					if(bounds.y > bounds.x)
						elementNode.TransformControl.Rotate(elementNode.GetWorldPosition(), Vector3.unitZ, 0.5 * Math.PI);
				}
				else
				{
					elementNode.TransformControl.ScaleBy(panelProps.Width / objectSize.x,
											  panelProps.Height / objectSize.y,
											  panelProps.Depth / objectSize.z);
					Vector3 bounds = elementNode.GetWorldExtends();
					if(bounds.y < bounds.x)
						elementNode.TransformControl.Rotate(elementNode.GetWorldPosition(), Vector3.unitZ, 0.5 * Math.PI);
				}
			}

			// This rectangle uses the scaled template's footprint and is copied to each placed
			// module in elementRep.
			var modelEx = new Poly3Ex(1);
			modelEx.AddContour(Poly3.CreateShapeRectangular(elementNode.WorldBounds.BoxWidth, elementNode.WorldBounds.BoxDepth, 0.0));

			double width = plantProps.GetPlantWidth(panelProps, false);
			double height = plantProps.GetPlantHeight(panelProps, false);
			double panelDX = panelProps.Width;
			double panelDY = panelProps.Height;

			// A zero anchor height is replaced by the roof hook template's height and written back
			// to the mounting data.
			if(plantProps.MountingData.AnchorHeight == 0.0 && roofHookNode != null)
				plantProps.MountingData.AnchorHeight = roofHookNode.GetWorldExtends().z;

			// Modules sit at minus parentDepthOffset, plus anchor height and construction depth,
			// plus the shim's z offset when profiles are top aligned.
			double zPos = -parentDepthOffset + plantProps.MountingData.AnchorHeight + plantProps.MountingData.MountingConstructionDepth;
			if(plantProps.MountingData.IsProfileTopAligned) // topalign entspricht shimOffset != null
				zPos += plantProps.MountingData.ShimOffset.z; //als z-Verschiebung von shim plus Einbaudicke

			Vector3 org = new Vector3();
			for(int i = 0; i < plantProps.CountX; ++i)
			{
				for(int j = 0; j < plantProps.CountY; ++j)
				{
					if(plantProps.GridFieldHasModule(i, j))
					{
						// Same centre formula as GetPanelPolys; extended properties may add an x
						// offset per column.
						org.x = -0.5 * width + panelDX * (i + 0.5) + (plantProps.DistanceX) * i + plantProps.Offset.x;
						org.x += ExtendedProps != null 
							? ExtendedProps.CalculatePanelOffsetX(GetFinalTransformation(panelProps, false, false), org.x, panelProps.Width, false) 
							: 0;
						org.y = -0.5 * height + panelDY * (j + 0.5) + (plantProps.DistanceY) * j + plantProps.Offset.y;
						org.z = zPos;

						if(isElementVisible)
						{
							// Each module gets its own clone, moved to its grid centre and tilted
							// about X by Slope around a point shifted in y by SlopeCenterOffest.
							ISceneNode newNode = elementNode.Clone(false, false);
							newNode.Transparent = panelProps.HasTransparentPanel;
							newNode.TransformControl.MoveTo(org);
							Vector3 rotOrigin = newNode.GetWorldPosition();
							rotOrigin.y += panelProps.SlopeCenterOffest;
							newNode.TransformControl.Rotate(rotOrigin, Vector3.unitX, panelProps.Slope);
							visualizationObject.AddChild(newNode);
						}

						// The outline is recorded even when panel nodes are hidden, so 2D views
						// still show modules.
						Poly3Ex amp = (Poly3Ex)modelEx.Clone();
						amp.Translate(org);
						elementRep.Add(amp);
					}
				}
			}
		}

		/// <summary>
		/// Collects the fastening lines of the parent roof crease.
		/// </summary>
		private void CreateRafterAxes()
		{
			// Axes are collected only when extended properties exist. For FlushRaters, the
			// crease's rafter axis field is used when there are no fastening lines.
			if(parentRoofCrease == null)
				return;

			rafterAxes.Clear();

			if(ExtendedProps != null && ExtendedProps.MountingType == RailMountingType.FlushRaters)
			{
				rafterAxes.AddRange(parentRoofCrease.GetFasteningLines(ExtendedProps.MountingType));
				if(rafterAxes.Count == 0 && parentRoofCrease.RafterAxisField != null)
				{
					for(int i = 0; i < parentRoofCrease.RafterAxisField.Count; ++i)
						rafterAxes.Add(new Line3(parentRoofCrease.RafterAxisField.Item(i).Org, parentRoofCrease.RafterAxisField.Item(i).End));
				}
			}
			else if(ExtendedProps != null)
				rafterAxes.AddRange(parentRoofCrease.GetFasteningLines(ExtendedProps.MountingType));
		}

		/// <summary>
		/// Rotates by RefNormalRotationXY, applies the plant transformation, then shifts along
		/// minus refNormal. For example, depth 0.04, parent offset 0.1 on roof and DepthOffset 0.02
		/// give a shift of 0.14. Half the depth is always read from PanelProps.
		/// </summary>
		public Matrix4 GetFinalTransformation(BaseRoofPanelProperties roofPanelProps, bool addHalfPanelDepth, bool addDepthOffset)
		{
			if(roofPanelProps == null) return null;
			Matrix4 retVal = Matrix4.RotationX(RefNormalRotationXY);
			retVal.PostConcat(transformation.Matrix);
			double thickness = addHalfPanelDepth ? 0.5 * PanelProps.Depth : 0.0;
			if(roofPanelProps.PositionType == PositionType.OnRoof)
				thickness += parentDepthOffset;
			if(addDepthOffset)
				thickness += roofPanelProps.DepthOffset;
			Vector3 trans = refNormal * (-thickness);
			retVal.PostTranslate(trans);
			return retVal;
		}

		/// <summary>
		/// Without roof panel properties, the plain transformation is used.
		/// </summary>
		private void UpdateTransformation()
		{
			if(visualizationObject == null) return;

			if(RoofPanelProps != null)
				visualizationObject.TransformControl.SetTransform(GetFinalTransformation(RoofPanelProps, true, true));
			else // fallback
				visualizationObject.TransformControl.SetTransform(transformation);
		}

		private void ValidateRoofCrease()
		{
			// Finds the crease under the plant's origin; when there is no roof parent or no
			// crease, nothing changes.
			Vector3 curValPos = this.transformation.ExtractTranslate();
			AECRoofElement parentRoof = Parent as AECRoofElement;
			if(parentRoof != null)
			{
				Vector3 pos = new Vector3(curValPos);
				RoofCrease newCrease = parentRoof.GetRoofCreaseAtPos(pos);
				if(newCrease == null) return;

				Vector3 newRefNormal = newCrease.GetCreaseNormal().Inverted();
				// A new crease or normal counts as a change only if the new crease has a rafter
				// axis field; missing axes with an available field force a change.
				bool creaseHasChangened = !newCrease.Equals(parentRoofCrease) || !newRefNormal.NearEqual(refNormal);
				if(creaseHasChangened && newCrease.RafterAxisField == null)
					creaseHasChangened = false;
				else if(rafterAxes.Count == 0 && newCrease.RafterAxisField != null)
					creaseHasChangened = true;

				// The crease is reassigned when it is a different object, or when axes are missing
				// but can be built.
				if(newCrease != parentRoofCrease || (rafterAxes.Count == 0 && newCrease.RafterAxisField != null))
					SetParentRoofCrease(newCrease);
				// Derives a missing area when no full update follows.
				if(plantArea == null && !creaseHasChangened)
					CalculatePlantArea();

				if(creaseHasChangened)
				{
					// On change, the normal is copied, the transformation is rebuilt from the Z
					// rotation and the origin, and area, holes and geometry are all recomputed.
					refNormal.CopyValuesFrom(newRefNormal);
					transformation.Reset();
					transformation.RotateZ(RefNormalRotationZ); // move origin to crease position, keep non 2d representation rotation
					transformation.Move(pos);
					CalculatePlantArea();
					CalculatePlantHoles();
					UpdateSolarPlant(false, false, true, false);
				}
				else if(!curValPos.NearEqual(pos))
				{
					Vector3 offset = pos - curValPos;
					if(openingSolid != null)
						openingSolid.Translate(offset);
					if(visualizationObject != null)
						visualizationObject.TransformControl.MoveBy(offset);
					transformation.Move(offset);
				}
			}
		}

		/// <summary>
		/// Nimmt einen Knoten und legt eine geklonte Kopie ab
		/// </summary>
		private ISceneNode CloneNode(ISceneNode source)
		{
			// Null input yields null; a clone is deep-copied, given this object's GUID, selectable
			// and dispose-locked.
			ISceneNode retVal = null;
			if(source != null)
			{
				retVal = source.Clone(true, false);
				retVal.GUID = ObjectGuid;
				retVal.Selectable = true;
				retVal.LockDispose = true;
			}
			return retVal;
		}

		private void LoadNodeFromFileProps(ref ISceneNode node, string filePath)
		{
			// An empty path or missing file leaves the node unchanged.
			if(string.IsNullOrEmpty(filePath) || !File.Exists(filePath))
				return;

			try
			{
				// The old node is unlocked and disposed before loading; if loading then throws,
				// the exception is logged and the node stays null.
				if(node != null)
				{
					node.LockDispose = false;	// needed because originaly loaded with LockDispose true
					SceneManager.DisposeSceneNode(node);
					node = null;
				}
				node = SceneManager.LoadSceneNode(filePath);
				// Loaded templates are centred, so offsets and moves elsewhere are relative to
				// their centre.
				node.HardCenterObject();
				node.Selectable = true;		// needed do deep select through solar panel plant
				node.LockDispose = true;    // needed because array of visualization nodes may store them and the 
				// may are dispossed by ViewMans if this node disposed
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc);
			}
		}

		private void UpdateVisualizationList()
		{
			// The anchor material always comes first, followed by materials from each loaded node
			// in a fixed order.
			ClearVisualizationMaterials();
			anchorMat = CreateMat();
			visualizationMaterials.Add(anchorMat);
			if(elementNode != null)
				elementNode.ExtractMaterials(visualizationMaterials);
			if(endClampNode != null)
				endClampNode.ExtractMaterials(visualizationMaterials);
			if(midClampNode != null)
				midClampNode.ExtractMaterials(visualizationMaterials);
			if(railClampNode != null)
				railClampNode.ExtractMaterials(visualizationMaterials);
			if(roofHookNode != null)
				roofHookNode.ExtractMaterials(visualizationMaterials);
			if(shimNode != null)
				shimNode.ExtractMaterials(visualizationMaterials);
		}

		/// <summary>
		/// Each clamp is cloned, centred, rotated, and raised by half its height so its base sits
		/// at the offset z; it is then moved to its position and tilted by the panel slope. Any
		/// failure is logged and ends placement.
		/// </summary>
		private void BuildMountingGeometry(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			try
			{
				if(endClampNode != null && plantProps.MountingData.EndClampOffset != null)
				{
					foreach(Vector3 pos in plantProps.MountingResult.EndClampPositions)
					{
						ISceneNode node = endClampNode.Clone(false, false);
						node.HardCenterObject();
						// A bool tag turns the clamp 180 degrees and mirrors its x offset; a
						// double tag adds a further Z rotation.
						bool rot = pos.Tag is bool ? (bool)pos.Tag : false;
						if(rot)
							node.TransformControl.RotateZ(Math.PI);

						double angle = pos.Tag is double ? (double)pos.Tag : 0.0;
						if(!angle.NearZero())
							node.TransformControl.RotateZ(angle);

						node.TransformControl.MoveBy(rot ? -plantProps.MountingData.EndClampOffset.x : plantProps.MountingData.EndClampOffset.x, //use differnt offsets for rotation
							plantProps.MountingData.EndClampOffset.y,
							plantProps.MountingData.EndClampOffset.z + 0.5 * node.WorldBounds.BoxHeight);
						node.TransformControl.MoveBy(pos);
						node.TransformControl.Rotate(node.GetWorldPosition(), Vector3.unitX, panelProps.Slope);
						visualizationObject.AddChild(node);

						// With top-aligned profiles, the clamp is raised by the shim's z offset
						// and a shim clone is placed with its base at the position.
						if(plantProps.MountingData.IsProfileTopAligned && shimNode != null) // topalign enspricht shimOffset != null
						{
							if(plantProps.MountingData.ShimOffset != null)
								node.TransformControl.MoveBy(0, 0, plantProps.MountingData.ShimOffset.z); //shim z-translation is applied on endclamp

							ISceneNode shimInstance = shimNode.Clone(false, false);
							shimInstance.HardCenterObject();
							shimInstance.TransformControl.MoveBy(0, 0, 0.5 * shimInstance.WorldBounds.BoxHeight);
							shimInstance.TransformControl.MoveBy(pos);
							visualizationObject.AddChild(shimInstance); // translation of endclamp z is applied on shim
						}
					}
				}
				if(midClampNode != null && plantProps.MountingData.MidClampOffset != null)
				{
					foreach(Vector3 pos in plantProps.MountingResult.MidClampPositions)
					{
						ISceneNode node = midClampNode.Clone(false, false);
						node.HardCenterObject();
						double angle = pos.Tag is double ? (double)pos.Tag : 0.0;
						if(!angle.NearZero())
							node.TransformControl.RotateZ(angle);
						node.TransformControl.MoveBy(plantProps.MountingData.MidClampOffset.x,
							plantProps.MountingData.MidClampOffset.y,
							plantProps.MountingData.MidClampOffset.z + 0.5 * node.WorldBounds.BoxHeight);
						node.TransformControl.MoveBy(pos);
						// Offset damit Oberflöchen von MidClamp und Modul aufeinander liegen
						double offset = panelProps.Depth - node.WorldBounds.BoxHeight;
						node.TransformControl.MoveBy(0, 0, offset);
						node.TransformControl.Rotate(node.GetWorldPosition(), Vector3.unitX, panelProps.Slope);
						visualizationObject.AddChild(node);

						if(plantProps.MountingData.IsProfileTopAligned && shimNode != null) // topalign enspricht shimOffset != null
						{
							if(plantProps.MountingData.ShimOffset != null)
								node.TransformControl.MoveBy(0, 0, plantProps.MountingData.ShimOffset.z);

							ISceneNode shimInstance = shimNode.Clone(false, false);
							shimInstance.HardCenterObject();
							shimInstance.TransformControl.MoveBy(0, 0, 0.5 * shimInstance.WorldBounds.BoxHeight);
							shimInstance.TransformControl.MoveBy(pos);
							visualizationObject.AddChild(shimInstance);
						}
					}
				}
				if(railClampNode != null && plantProps.MountingData.RailClampOffset != null)
				{
					foreach(Vector3 pos in plantProps.MountingResult.RailClampPositions)
					{
						ISceneNode node = railClampNode.Clone(false, false);
						node.HardCenterObject();
						double angle = pos.Tag is double ? (double)pos.Tag : 0.0;
						if(!angle.NearZero())
							node.TransformControl.RotateZ(angle);
						node.TransformControl.MoveBy(plantProps.MountingData.RailClampOffset.x,
							plantProps.MountingData.RailClampOffset.y,
							plantProps.MountingData.RailClampOffset.z + 0.5 * node.WorldBounds.BoxHeight);
						node.TransformControl.MoveBy(pos);
						visualizationObject.AddChild(node);
					}
				}
				if(roofHookNode != null && plantProps.MountingData.RoofHookOffset != null)
				{
					// Scale is reset first so repeated rebuilds do not compound. The hook's z is
					// then scaled to AnchorHeight, for example height 0.1 and anchor 0.15 give
					// 1.5.
					roofHookNode.TransformControl.ResetScale();
					double roofHookDepth = roofHookNode.GetWorldExtends().z;
					double scale = plantProps.MountingData.AnchorHeight / roofHookDepth;
					roofHookNode.TransformControl.ScaleBy(1.0, 1.0, scale);

					foreach(Vector3 pos in plantProps.MountingResult.AnchorPositions)
					{
						ISceneNode node = roofHookNode.Clone(false, false);
						node.HardCenterObject();
						node.TransformControl.RotateZ(plantProps.MountingData.RoofHookRotation);
						node.TransformControl.MoveBy(plantProps.MountingData.RoofHookOffset.x,
							plantProps.MountingData.RoofHookOffset.y, plantProps.MountingData.RoofHookOffset.z +
							0.5 * node.WorldBounds.BoxHeight);
						node.TransformControl.MoveBy(pos);
						visualizationObject.AddChild(node);
					}
				}
			}
			catch(Exception exc)
			{
				Logging.Log(this, exc);
			}
		}

		/// <summary>
		/// Determines the type of the extended properties in the property container
		/// </summary>
		private void DetermineExtendedProperties()
		{
			// The first matching entry wins; with none, extendedType is null.
			extendedType = null;
			foreach(BaseProperties bProps in objectProps)
			{
				if(bProps is IExtendedPlantProperties)
				{
					extendedType = bProps.GetType();
					break;
				}
			}
		}

		#region Contenxt Menu

		private void OnCreatePlantView(object sender, EventArgs e)
		{
			try 
			{
				// Finds the plugin type by name and calls CreatePlantView by reflection on the
				// loaded instance of that type, passing the document and this plant.
				Type plugInType = Type.GetType("Brivelin.PlugIns.SolarCalnovia.SolarCalnovia, SolarCalnovia");
				if(plugInType == null)
				{
					Logging.Log(this, "OnCreatePlantView", "Missing Solar-Plugin-Type!", LoggingType.Debug);
					return;
				}
				foreach(PlugInData pInit in CyPlugInHost.PlugIns)
				{
					if(pInit.PlugIn != null && pInit.PlugIn.GetType().Equals(plugInType))
					{
						plugInType.InvokeMember("CreatePlantView", 
												BindingFlags.InvokeMethod, 
												null, 
												pInit.PlugIn, 
												new object[]{this.Document, this});
						break;
					}
				}
			} 
			catch (Exception exc) 
			{
				Logging.Log(this, exc);
			}

			ViewManTopView tViewMan = Application.ActiveViewMan as ViewManTopView;
			if(tViewMan == null)
			{
				foreach(ViewMan viewMan in objectDocument.ViewManContainer)
				{
					tViewMan = viewMan as ViewManTopView;
					if(tViewMan != null)
						break;
				}
				return;
			}
		}

		private void OnDeleteSolarPanelElement(object sender, EventArgs e)
		{
			// Delegates to the extended properties' module layout editing; does nothing without
			// them.
			IExtendedPlantProperties extendedProps = ExtendedProps;
			if(extendedProps != null)
			{
				extendedProps.EditModulLayout();
			}
		}

		private void OnProfileLayoutPlan(object sender, EventArgs e)
		{
			if(ExtendedProps != null)
				ExtendedProps.CreateProfilePlan();
		}

		#endregion Contenxt Menu

		/// <summary>
		/// Discretizes a circle into 16 edges and adds two diagonals whose ends lie on the circle;
		/// for radius 0.06, half is about 0.0424.
		/// </summary>
		private static Line2List CreateAnchorSymbol()
		{
			Line2List retVal = new Circle2(Vector2.zeroVector, cxMountingBorder).Discretize(cSymbolSteps).GetEdges();
			double half = 0.5 * Math.Sqrt(2.0) * cxMountingBorder;
			retVal.Add(new Line2(-half, -half, half, half));
			retVal.Add(new Line2(-half, half, half, -half));
			return retVal;
		}

		/// <summary>
		/// A fresh gray base material with diffuse intensity 0.8.
		/// </summary>
		private static IMaterial CreateMat()
		{
			IMaterial retVal = SceneManager.CreateBaseMaterial();
			retVal.BaseColor = new Brivelin.CyVisu.Color4(Color.Gray);
			retVal.DiffuseIntensity = 0.8;
			return retVal;
		}

		private static string FormatLength(double length)
		{
			// Uses the settings unit when available, otherwise three decimals followed by m.
			if(unit != null)
				return unit.FormatValue(length, true);

			return string.Format("{0:F3}{1}", length, "m");
		}

		#region IPartsListProvider Members

		public PartsListProperties PartsListProps
		{
			// Returns the first PartsListProperties in the property list, or null.
			get { return objectProps.OfType<PartsListProperties>().FirstOrDefault(); }
		}

		public void CreatePartsList()
		{
		}

		#endregion
		#region IProductSolidCreator Members

		public string Name
		{
			get 
			{
				// Null without plant properties; otherwise the plant's object name.
				if(PlantProps == null) return null;
				return PlantProps.ObjectName; 
			}
		}

		#endregion
	}
}
