/*
 * Models a grid of solar modules lying on a roof crease, builds its 2D and 3D representations, and
 * keeps it attached to the roof under it. The plant outline comes from the crease's first surface,
 * minus a border, unless the user has reshaped it. Holes come from that crease's surface holes,
 * its roof windows and user-drawn holes. UpdateSolarPlant loads the module and mounting scene
 * files and collects their materials, then runs ConstructSolidGeometry, whose Rebuild lays out the
 * grid, asks the properties for the mounting result and clones a template node for each module,
 * profile, clamp and hook. Moves and transforms call ValidateParentRoof, which re-reads the crease
 * and rebuilds when the crease or its normal changes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyCore.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyRoof;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;


namespace Torvolio.CaltaRa.Elements
{
	#region --- Class BaseSolarPlant ---------------------------------------------------------------

	/// <summary>
	/// Persisted with class version 13. The constructor and GetObjectData both set ObjectVersion to
	/// 13, and the deserialization constructor reads newer fields only when the stored version is
	/// high enough.
	/// </summary>
	[Serializable]
	[ClassVersion(13)]
	public class BaseSolarPlant : BaseRoofPanel, IReshapeable, ICustomTaskProvider, ISolidCursorProvider, IPartsListProvider
	{
		#region --- interne Members ----------------------------------------

		/// <summary>
		/// World extents of the freshly loaded module model, taken in UpdateSolarPlant before any
		/// scaling; AllocateElementRep divides the panel dimensions by it to size the module
		/// clones, and skips scaling while it is null.
		/// </summary>
		protected Vector3 objectSize;

		/// <summary>
		/// Plant outline in world coordinates. CollectSurface sets it from the first roof surface,
		/// lifted by the roof's level Z; Reshape sets it from a user polygon projected onto the
		/// reference plane. Insert2DRep brings it into plant-local coordinates only for custom
		/// views.
		/// </summary>
		private Poly3                     plantArea;
		/// <summary>
		/// Cleared and refilled by UnifyHoles from roof surface holes and roof windows, with the
		/// user holes appended last. The copy and deserialization constructors replace null with an
		/// empty list.
		/// </summary>
		private Poly3List                 plantHoles;
		/// <summary>
		/// Holes drawn by the user, stored from version 12 on. UnifyHoles appends them to
		/// plantHoles after the roof holes have been lifted by the level Z, so they are not shifted
		/// themselves.
		/// </summary>
		private Poly3List                 userPlantHoles;
		/// <summary>
		/// Template node for one module. It is loaded from panelProps.ObjectFile, rescaled in place
		/// by AllocateElementRep and cloned once per grid field that holds a module.
		/// </summary>
		private ISceneNode                elementNode;
		/// <summary>
		/// Mounting templates for end, mid and rail clamps, shims and roof hooks. UpdateSolarPlant
		/// loads them only when the plant has a mounting construction, and ConstructClamps clones
		/// them per computed position.
		/// </summary>
		private ISceneNode                endClampNode;
		private ISceneNode                midClampNode;
		private ISceneNode                railClampNode;
		private ISceneNode                shimNode;
		private ISceneNode                roofHookNode;

		/// <summary>
		/// False while the object is being deserialized and set to true in
		/// OnReconstructSolidGeometry. CollectSurface returns early while it is false, so a loaded
		/// outline is not replaced by the roof surface during loading.
		/// </summary>
		private bool                      applySolidTransform = true;
		/// <summary>
		/// Visibility of subtype 0 (the modules) as seen by the last 3D insert. While false,
		/// AllocateElementRep adds no module nodes but still fills elementRep.
		/// </summary>
		private bool                      elementsVisible = true;
		/// <summary>
		/// One rectangular contour per placed module, in plant-local coordinates and without slope.
		/// It is rebuilt by AllocateElementRep and drawn by Insert2DRep in top and custom views.
		/// </summary>
		private Poly3ExList               elementRep = new Poly3ExList();
		/// <summary>
		/// Set by Reshape once the user has given the outline by hand. Rebuild then skips
		/// CollectSurface so the user outline survives rebuilds; it is persisted from version 13.
		/// </summary>
		private bool                      userSized = false;

		/// <summary>
		/// Fastening axes of the parent crease, filled by CollectRafterAxes and passed to the grid,
		/// check and mounting computations. Readonly still lets the deserialization constructor
		/// assign it.
		/// </summary>
		private readonly Line3List        rafterAxes;

		/// <summary>
		/// Gray default material that SolarPlantMaterialCollect places first in
		/// visualizationMaterials; OnReconstructReferences takes it back from index 0.
		/// </summary>
		private IMaterial                 baseMaterial;
		/// <summary>
		/// Runtime type of the first IExtendedPlantProperties found in objectProps.
		/// SolarPlantPlantTypeCollect sets it, and the ExtendedProps getter looks it up.
		/// </summary>
		private Type                      plantPropsType;

		/// <summary>
		/// Radius of the anchor callout circle built by CreateCalloutSymbol; vcRes is the
		/// resolution passed to the circle's discretization.
		/// </summary>
		private const double              markerRadius = 0.06;
		private const int                 vcRes = 16;
		private const int                 currentObjectVersion = 13;


		#endregion

		#region --- Konstruktoren ------------------------------------------

		/// <summary>
		/// Creates a plant from dialog property sets. Only BaseProperties whose base type is
		/// BaseSolarPlant and whose subtype is 0 are taken. The insertion parent is set only while
		/// OnParentChanged validates the roof crease and the first full UpdateSolarPlant runs, and
		/// it is cleared afterwards.
		/// </summary>
		public BaseSolarPlant(Document doc, AECElement insertionParent, Transform3D transformation,
				Vector3 referenceNormal, IList propsList, bool previewObject) :
			base(doc, null, transformation, referenceNormal)
		{
			ObjectVersion = 13;

			Type baseType = typeof(BaseSolarPlant);
			foreach (object obj in propsList)
			{
				BaseProperties props = obj as BaseProperties;
				if ((props != null) && (props.BaseObjectType == baseType) && (props.BaseObjectSubType == 0))
				{
					// Preview objects share the given property instances. A real plant gets
					// clones, so later edits to it do not change the list it was created from.
					objectProps.Add(previewObject ? props : ((BaseProperties)((CyDialogData)props).Clone()));
				}
			}
			baseMaterial = baseMaterialCreate();

			rafterAxes = new Line3List();

			// Must run before UpdateSolarPlant, because the ExtendedProps getter depends on
			// plantPropsType.
			SolarPlantPlantTypeCollect();

			SetInsertionParent(insertionParent);
			OnParentChanged();

			UpdateSolarPlant(true, true, true, false);

			SetInsertionParent(null);
		}

		/// <summary>
		/// After dialog data is applied, the extended properties are synchronized first. A missing
		/// reason or ValueChanged triggers a full reload and rebuild. ImageChanged rebuilds the
		/// geometry without reloading any file. Any other reason causes no update here.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			IExtendedPlantProperties eProps = ExtendedProps;
			if (eProps != null) eProps.UpdateProperties(PanelProps, PlantProps, true);

			if ((eventArgs == null) || (eventArgs.EventArgs == null))
			{
				UpdateSolarPlant(true, true, true, false);
				return;
			}
			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.ValueChanged:
					UpdateSolarPlant(true, true, true, false);
					break;
				case DialogChangeReason.ImageChanged:
					UpdateSolarPlant(false, false, true, false);
					break;
			}
		}

		/// <summary>
		/// Copy constructor used by Clone and CloneUndo. Outlines, hole lists and rafter axes are
		/// copied into new lists, and every template node is copied with SubtreeCopy.
		/// SolarPlantMaterialCollect runs after the node copies so the materials come from the
		/// copied nodes.
		/// </summary>
		public BaseSolarPlant(BaseSolarPlant source) : base(source)
		{
			plantArea = source.plantArea != null ? new Poly3(source.plantArea) : null;
			plantHoles = source.plantHoles != null ? new Poly3List(source.plantHoles) : new Poly3List();
			userPlantHoles = source.userPlantHoles != null ?  new Poly3List(source.userPlantHoles) : new Poly3List();

			elementNode = SubtreeCopy(source.elementNode);
			endClampNode = SubtreeCopy(source.endClampNode);
			midClampNode = SubtreeCopy(source.midClampNode);
			railClampNode = SubtreeCopy(source.railClampNode);
			roofHookNode = SubtreeCopy(source.roofHookNode);
			shimNode = SubtreeCopy(source.shimNode);

			rafterAxes = source.rafterAxes != null ? new Line3List(source.rafterAxes) : new Line3List();

			SolarPlantMaterialCollect();

			if (source.objectSize != null)
				objectSize = (Vector3)source.objectSize.Clone();
			else
				objectSize = null;

			baseMaterial = source.baseMaterial.Clone(false);
            userSized = source.userSized;

			SolarPlantPlantTypeCollect();
		}

		/// <summary>
		/// Fields are read only from the version that introduced them: outline and holes from 10,
		/// rafter axes from 11, user holes from 12, userSized from 13. A version-11 object
		/// therefore gets empty user holes and userSized false. A read failure is logged, and the
		/// lists still end up non-null.
		/// </summary>
		public BaseSolarPlant(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			applySolidTransform = false;
			try
			{
				if (ObjectVersion >= 10)
				{
					plantArea = (Poly3)info.GetValue("plantArea", typeof(Poly3));
					plantHoles = (Poly3List)info.GetValue("plantHoles", typeof(Poly3List));
				}
				if (ObjectVersion >= 11)
				{
					rafterAxes = (Line3List)info.GetValue("rafterAxes", typeof(Line3List));
				}
				if (ObjectVersion >= 12)
				{
					userPlantHoles = (Poly3List)info.GetValue("userPlantHoles", typeof(Poly3List));
				}
				if (ObjectVersion >= 13)
				{
					userSized = info.GetBoolean("userSized");
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
			if (plantHoles == null) plantHoles = new Poly3List();
			if (userPlantHoles == null) userPlantHoles = new Poly3List();
			if (rafterAxes == null) rafterAxes = new Line3List();
		}

		#endregion

		#region --- IO -----------------------------------------------------

		/// <summary>
		/// ObjectVersion is set to 13 before the base call, matching the five fields that are
		/// always written below and that the deserialization constructor reads back at that
		/// version.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			ObjectVersion = 13;

			base.GetObjectData(info, context);

			info.AddValue("plantArea", plantArea);
			info.AddValue("plantHoles", plantHoles);
			info.AddValue("rafterAxes", rafterAxes);
			info.AddValue("userPlantHoles", userPlantHoles);
			info.AddValue("userSized", userSized);
		}

		#endregion

		#region --- explizite Implementation von BaseObject ----------------

		/// <summary>
		/// Draws outline and holes, in plant-local coordinates for custom views and in world
		/// coordinates for all others. Top and custom views also get module rectangles, profile
		/// axes and anchor callouts. If that layer is not drawn, they show a projection of the 3D
		/// mesh instead. Section views insert the mesh as a section.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			BaseSolarPlantProperties plantProps = PlantProps;
			if (plantProps == null) return;
			VisibilitySubType subType = viewMan.ViewVisibilities.ExcludedSubTypes.Find(
				s => s.BaseObjectType == typeof(BaseSolarPlant));
			Matrix4 finalTransformation = GetFinalTransformation(PanelProps, false, false);
			Matrix4 inverseTransformation = finalTransformation.Inverse();
			if (viewMan is ViewManCustom)
			{
				if (plantArea != null)
				{
					Poly3 area = new Poly3(plantArea);
					area.Transform(inverseTransformation);
					viewMan.InsertPoly3(this, area, plantProps.AreaLineProps, plantProps.AreaFillProps, V2DObjectBehaviorFlags.Default);
				}
				foreach (Poly3 hole in plantHoles)
				{
					Poly3 holePoly = new Poly3(hole);
					holePoly.Transform(inverseTransformation);
					viewMan.InsertPoly3(this, holePoly, plantProps.HoleLineProps, plantProps.HoleFillProps, V2DObjectBehaviorFlags.Default);
				}
			}
			else
			{
				viewMan.InsertPoly3(this, plantArea, plantProps.AreaLineProps, plantProps.AreaFillProps, V2DObjectBehaviorFlags.Default);
				if (plantHoles != null)
				{
					foreach (Poly3 hole in plantHoles)
					{
						viewMan.InsertPoly3(this, hole, plantProps.HoleLineProps, plantProps.HoleFillProps, V2DObjectBehaviorFlags.Default);
					}
				}
			}
			ISceneNode visuNode = GetVisualizationObject();
			if (viewMan is ViewManTopView || viewMan is ViewManCustom)
			{
				// Trace: with no exclusion entry, mounting is drawn only when modules were
				// allocated. With an exclusion entry, it is drawn when its flag 0 is unset, even
				// if elementRep is empty. Otherwise the mesh branch below is tried.
				if ((elementRep.Count > 0 && subType == null) || (subType != null && !subType.Flags[0]))
				{
					// Custom views already work in plant-local coordinates. The top view needs
					// elementRep and the mounting axes, which are local, moved into world
					// coordinates.
					Matrix4 matrix = viewMan is ViewManCustom ? Matrix4.identityMatrix : finalTransformation;
					if (IsSubTypeVisible(0))
					{
						Poly3ExList elements = elementRep.Copy();
						foreach (Poly3Ex element in elements) element.Transform(matrix);
						viewMan.InsertPoly3ExList(this, elements, plantProps.ElementLineProps, plantProps.ElementFillProps, V2DObjectBehaviorFlags.Default);
					}
					RoofMountingResult mountingResult = plantProps.MountingResult;
					// Capacity is preset to the sum of the three axis sets. The axes are added in
					// the order horizontal, lower horizontal, vertical.
					Line3List profileAxes = new Line3List(mountingResult.ProfileAxesH.Count + mountingResult.ProfileAxesV.Count + mountingResult.ProfileAxesHLower.Count);
					profileAxes.AddRange(mountingResult.ProfileAxesH.Copy());
					profileAxes.AddRange(mountingResult.ProfileAxesHLower.Copy());
					profileAxes.AddRange(mountingResult.ProfileAxesV.Copy());
					profileAxes.Transform(matrix);
					Line2List profileLines = new Line2List();
					foreach (Line3 axis in profileAxes)
					{
						profileLines.Add(new Line2(viewMan.WCtoViewManC(axis)));
					}
					if (profileLines.Count > 0)
					{
						V2DMultiLines profiles = new V2DMultiLines(profileLines, plantProps.MountingLineProps, V2DObjectBehaviorFlags.Default);
						viewMan.InsertV2DObject(this, profiles);
					}
					Line2List anchorLines = new Line2List();
					foreach (Vector3 anchorPosition in mountingResult.AnchorPositions)
					{
						// The shared callout symbol (circle with a cross) is copied for each
						// anchor and moved to the anchor's view coordinates.
						Line2List symbol = callout.Copy();
						Vector3 pos = anchorPosition.Transformed(matrix);
						Vector2 symbolPos = new Vector2(viewMan.WCtoViewManC(pos));
						symbol.Translate(symbolPos.x, symbolPos.y);
						anchorLines.AddRange(symbol);
					}
					if (anchorLines.Count > 0)
					{
						V2DMultiLines anchors = new V2DMultiLines(anchorLines, plantProps.AnchorLineProps, V2DObjectBehaviorFlags.Default);
						viewMan.InsertV2DObject(this, anchors);
					}
				}
				else if (visuNode != null && visuNode.ChildCount > 0)
				{
					// Projects the 3D visualization through the inverse view transform when no
					// mounting layer was drawn.
					Matrix4 viewInverse = viewMan.Transform.Inverse();
					V2DMeshObject meshObject = new V2DMeshObject(visualizationObject, visualizationObject.GetWorldPosition(), viewInverse,
						BMeshObject.MeshLineProps, V2DObjectBehaviorFlags.Default, viewMan.RepresentationFlags);
					viewMan.InsertV2DObject(this, meshObject);
				}
			}
			else if (viewMan is ViewManSection && visuNode != null && visuNode.ChildCount > 0)
			{
				((ViewManSection)viewMan).InsertMeshObject(this, visualizationObject, BMeshObject.MeshLineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Default);
			}
		}

		/// <summary>
		/// Skipped while a mutator hides the object. When the visibility of subtype 0 has changed
		/// since the last insert, the visualization is disposed, so GetVisualizationObject rebuilds
		/// it with or without module nodes. Errors are logged and not rethrown.
		/// </summary>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
			if (IsInvisibleByMutator()) return;
			bool wasVisible = elementsVisible;
			elementsVisible = viewMan.ViewVisibilities.IsObjectSubTypeVisible(this, 0);
			if (wasVisible != elementsVisible) DisposeVisualizationObject(false);
			try
			{
				ISceneNode visuNode = GetVisualizationObject();
				if (visuNode != null)
				{
					visuNode.Selected = objectSelected;
					visuNode.Highlighted = objectHighlighted;
					viewMan.InsertVisualizationObject(this, visuNode);
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Takes title, text and image from info chunks of the module model; because the loop
		/// continues, the last decodable chunk wins. The image is cloned before fileInfo is
		/// disposed, and fileInfo is disposed only when it carried an image. An empty result falls
		/// back to the base tooltip. A mounting summary is appended when a construction exists.
		/// </summary>
		public override ObjectToolTipInfo GetToolTipInfo()
		{
			ObjectToolTipInfo info = null;
			if (elementNode != null && elementNode.NonVisualChunks != null)
			{
				foreach (FileChunk chunk in elementNode.NonVisualChunks)
				{
					if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO)
					{
						CygFileInfo fileInfo = CygFile.DecodeInfoChunk(chunk);
						if (fileInfo != null)
						{
							info = new ObjectToolTipInfo();
							info.ToolTipTitle = fileInfo.ToolTipTitle;
							info.ToolTipText = fileInfo.ToolTipText;
							if (fileInfo.ToolTipImage != null)
							{
								info.ToolTipImage = (Image)fileInfo.ToolTipImage.Clone();
								fileInfo.Dispose();
							}
						}
					}
				}
			}
			if (info == null || info.IsEmpty)
			{
				info = base.GetToolTipInfo();
			}
			BaseSolarPlantProperties plantProps = PlantProps;
			if (plantProps != null && plantProps.MountingData.HasMountingConstruction)
			{
				StringBuilder text = new StringBuilder("<br/>");
				text.Append("<br/>");
				if (!string.IsNullOrEmpty(plantProps.ObjectName))
				{
					text.Append(plantProps.ObjectName);
					text.Append("<br/>");
					text.Append("<br/>");
				}
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatProfileH"), FormatMeterLengthString(plantProps.MountingResult.TotalProfileLengthH)));
				text.Append("<br/>");
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatProfileV"), FormatMeterLengthString(plantProps.MountingResult.TotalProfileLengthV)));
				text.Append("<br/>");
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatRoofHooks"), plantProps.MountingResult.AnchorPositions.Count));
				text.Append("<br/>");
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatEndClamps"), plantProps.MountingResult.EndClampPositions.Count));
				text.Append("<br/>");
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatMidClamps"), plantProps.MountingResult.MidClampPositions.Count));
				text.Append("<br/>");
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatRailClamps"), plantProps.MountingResult.RailClampPositions.Count));
				text.Append("<br/>");
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatModules"), plantProps.GetNumberOfModules()));
				text.Append("<br/>");
				// Peak power per module times module count, divided by 1000; for example 300 and
				// 20 modules give 6.
				text.Append(string.Format(ResourceHelper.GetString("strMountingFormatPeakPower"), PanelProps.PeakPower * plantProps.GetNumberOfModules() / 1000.0));
				info.ToolTipText += text.ToString();
			}
			return info;
		}

		public override Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
		{
			return new CursorBaseObject(tool, this, refPoint);
		}

		/// <summary>
		/// The undo entry registers the root of the element tree rather than this plant alone.
		/// </summary>
		protected override void InitializeUpdateUndo()
		{
			if (objectDocument != null && objectDocument.DocUndoManager != null)
			{
				AECElement root = GetRoot();
				objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.Modify, GetTypeName(TypeNameCase.CaseSensitiveSingular));
				objectDocument.DocUndoManager.AddElement(root);
			}
		}

		/// <summary>
		/// ValidateParentRoof replaces visualizationObject only when it rebuilds because the crease
		/// or normal changed. If the node is still the same, nothing was rebuilt, so the geometry
		/// is refreshed here and the extended properties are told that the plant changed.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);
			ISceneNode previousVisualization = visualizationObject;
			ValidateParentRoof();
			if (previousVisualization == visualizationObject)
			{
				UpdateSolarPlant(false, false, true, false);
				IExtendedPlantProperties eProps = ExtendedProps;
				if (eProps != null) eProps.PlantChanged();
			}
		}

		/// <summary>
		/// Rotation and the mirror and transform overrides below only revalidate the parent roof
		/// after the base operation.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			ValidateParentRoof();
		}

		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			base.Mirror(center, axis, createUndoEntry);
			ValidateParentRoof();
		}

		public override void Mirror(Plane plane, bool createUndoEntry)
		{
			base.Mirror(plane, createUndoEntry);
			ValidateParentRoof();
		}

		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);
			ValidateParentRoof();
		}

		/// <summary>
		/// Plural and genitive have their own strings; every other case returns the singular.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.CaseSensitivePlural:
					return ResourceHelper.GetString("strSolarPlantPlural");
				case TypeNameCase.CaseSensitiveGenetive:
					return ResourceHelper.GetString("strSolarPlantGenitive");
			}
			return ResourceHelper.GetString("strSolarPlantSingular");
		}

		/// <summary>
		/// Returns null for null arguments. Preview events of the page dialog are ignored.
		/// </summary>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null) return null;
			IList pageList = AddDialogPages(args);
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.IgnoreEvents;
			return pageList;
		}

		/// <summary>
		/// Reloads all files and rebuilds fully before handing out the node.
		/// </summary>
		public override ISceneNode CreateVisualizationObject()
		{
			UpdateSolarPlant(true, true, true, false);
			return GetVisualizationObject();
		}

		/// <summary>
		/// Builds the node lazily on first request. Rebuild returns without a node when properties
		/// are missing, so null can be returned as well as after a logged error.
		/// </summary>
		public override ISceneNode GetVisualizationObject()
		{
			try
			{
				if (visualizationObject == null)
				{
					Rebuild();
					ApplyTransformation();
				}
				return visualizationObject;
			}
			catch(Exception ex)
			{
				Logging.Log(null, ex);
				return null;
			}
		}

		/// <summary>
		/// Always rebuilds the group node after the base construction and then places it with the
		/// final transformation.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			base.ConstructSolidGeometry();
			Rebuild();
			ApplyTransformation();
		}

		/// <summary>
		/// The selection state is captured before the tree is removed and restored after it is
		/// rebuilt with Transformed update data and reinserted into the same foil.
		/// </summary>
		public override void TransformedTree()
		{
			bool isMarkedSelected = IsSelected;
			BFoil actFoil = Foil;
			Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
			Object treeUpdateData = Tree.GetUpdateData(TreeMutationReason.Transformed);
			Tree.RebuildTree(treeUpdateData);
			Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, actFoil);
			if (isMarkedSelected)
			{
				IsSelected = true;
			}
		}

		/// <summary>
		/// With a roof parent and a non-default reason, update and rebuild requests go to the
		/// parent roof, while undo, transformed-tree and update-data handling stay with this plant.
		/// </summary>
		public override void InitDelegates(TreeMutationReason reason)
		{
			AECRoofElement parent = Parent as AECRoofElement;
			// Without a roof parent only the base delegates are set, whatever the reason.
			if (parent == null)
			{
				base.InitDelegates(reason);
			}
			else if (reason == default(TreeMutationReason))
			{
				base.InitDelegates(reason);
			}
			else
			{
				Tree.SetUndoEntryDelegate = this;
				Tree.SetUpdateDelegates = parent;
				Tree.SetRebuildDelegates = parent;
				Tree.SetTransformedTreeDelegate = this;
				Tree.SetGetUpdateDataDelegate = this;
			}
		}

		#endregion

		#region --- explizite Implementation von AECElement ----------------

		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		#endregion

		#region eigenstaendige Implementation

		/// <summary>
		/// Returns the solar panel property set, typed as the general roof panel properties.
		/// </summary>
		public override BaseRoofPanelProperties RoofPanelProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseRoofPanelProperties;
			}
		}

		public override RoofPanelRepresentationProperties RepresentationProps { get { return null; } }

		/// <summary>
		/// Width, height and depth derive from the plant properties and the panel size; their
		/// setters ignore the value, and each getter returns 0 without plant properties.
		/// </summary>
		public override double Width
		{
			get
			{
				BaseSolarPlantProperties plantProps = PlantProps;
				return plantProps != null ? plantProps.GetPlantWidth(PanelProps, true) : 0;
			}
			set { }
		}

		public override double Height
		{
			get
			{
				BaseSolarPlantProperties plantProps = PlantProps;
				return plantProps != null ? plantProps.GetPlantHeight(PanelProps, true) : 0;
			}
			set { }
		}

		public override double Depth
		{
			get
			{
				BaseSolarPlantProperties plantProps = PlantProps;
				return plantProps != null ? plantProps.GetPlantDepth(PanelProps) : 0;
			}
			set { }
		}

		/// <summary>
		/// Converts the holes into plant-local 2D polygons using the inverse of the final
		/// transformation, without half panel depth or depth offset.
		/// </summary>
		public Torvolio.CyMath.Collections.Poly2List GetHoles2()
		{
			Poly3List holes = this.plantHoles.Copy();
			holes.Transform(this.GetFinalTransformation(this.PanelProps, false, false).Inverse());
			return new Poly2List(holes);
		}

		/// <summary>
		/// After references are restored, the base material is taken from index 0 of the collected
		/// materials, the extended property type is looked up again and the extended properties are
		/// synchronized.
		/// </summary>
		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();

			baseMaterial = visualizationMaterials.Count > 0 ? visualizationMaterials[0] : null;
			SolarPlantPlantTypeCollect();
			IExtendedPlantProperties eProps = ExtendedProps;
			if (eProps != null) eProps.UpdateProperties(PanelProps, PlantProps, true);
		}

		/// <summary>
		/// Re-enables CollectSurface before anything else. Unless the geometry was already
		/// reconstructed, it validates the parent and reloads the files, applying only the
		/// transformation, and the base then constructs the geometry.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			applySolidTransform = true;
			if (reconstructedSolidGeometry) return;
			OnParentChanged();
			UpdateSolarPlant(true, true, false, true);
			base.OnReconstructSolidGeometry();
		}

		/// <summary>
		/// Roof crease validation runs only when autoValidateRoofCrease is set.
		/// </summary>
		public override void OnParentChanged()
		{
			base.OnParentChanged();
			if (autoValidateRoofCrease) ValidateParentRoof();
		}

		/// <summary>
		/// Finds a roof or dormer at the plant's insertion point in the active geometric view map.
		/// The plant is reparented only when a different, non-null roof is found, and true is
		/// returned only then; without such a view map the result is false.
		/// </summary>
		protected override bool ValidateParent()
		{
			IAECElement currentParent = Parent;
			Vector3 pos = transformation.ExtractTranslate();

			AECRoofElement newParent = null;
			ObjectDetectionArgs odArgs = new ObjectDetectionArgs();
			odArgs.IncludeTypes.Add(typeof(BaseRoof));
			odArgs.IncludeTypes.Add(typeof(BaseDormer));
			odArgs.ActiveFoil = objectFoil;
			IViewMapGeo vmGeo = Application.ActiveViewMap as IViewMapGeo;
			if (vmGeo != null)
			{
				newParent = vmGeo.ObjectUnderCursor(pos, odArgs) as AECRoofElement;
			}
			if (currentParent != newParent)
			{
				if (newParent != null)
				{
					newParent.AddChildElement(this, false);
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// The old axes are cleared unless the geometry was already reconstructed, so a null crease
		/// can leave loaded axes in place. A non-null crease refreshes axes, outline and holes, in
		/// that order.
		/// </summary>
		public override void SetParentRoofCrease(RoofCrease roofCrease)
		{
			base.SetParentRoofCrease(roofCrease);
			if (!reconstructedSolidGeometry) rafterAxes.Clear();
			if (roofCrease == null) return;
			CollectRafterAxes();
			CollectSurface();
			UnifyHoles();
		}

		/// <summary>
		/// A rebuilt parent can move or replace the crease, so the parent is validated again.
		/// </summary>
		public override void OnParentRebuilt()
		{
			base.OnParentRebuilt();
			OnParentChanged();
		}

		/// <summary>
		/// Plane through the insertion point, moved by parentDepthOffset against refNormal; normal
		/// (0,0,1), offset 0.1 and z 5 give a plane at z 4.9.
		/// </summary>
		public override Plane GetRefPlane()
		{
			Vector3 pos = transformation.ExtractTranslate();
			Vector3 offset = refNormal * -parentDepthOffset;
			pos.Translate(offset);
			return new Plane(refNormal, pos);
		}

		/// <summary>
		/// Reshaping is allowed for every modification, in the top view only, without numeric
		/// input.
		/// </summary>
		public bool IsModifiableBy(ReshapeModifications modification)
		{
			return true;
		}

		public bool AlwaysReshape3D { get { return false; } }

		/// <summary>
		/// Outline copy flattened to z = 0 for top-view reshaping; null when there is no outline
		/// yet.
		/// </summary>
		public IGeo3D GeometricData
		{
			get
			{
				if (plantArea == null) return null;
				else
				{
					Poly3 ret = new Poly3(plantArea);
					foreach (Vector3 v in ret.Points) v.z = 0.0;
					return ret;
				}
			}
		}

		/// <summary>
		/// Uses the base reference plane, not the depth-offset plane of this class.
		/// </summary>
		public Plane ReshapePlane { get { return base.GetRefPlane(); } }

		public bool IsReshapeableNumeric { get { return false; } }

		public AllowedReshapeViews AllowedViews
		{
			get { return AllowedReshapeViews.TopView; }
			set { }
		}

		public bool ResizeAtOnce { get { return false; } }

		/// <summary>
		/// Only a Poly3 is taken. Each point is lifted onto the reference plane by its z at x and
		/// y, then copied into the outline. userSized is set so Rebuild keeps this outline, and the
		/// geometry is rebuilt without reloading files.
		/// </summary>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			base.Reshape(reshapeData, createUndoEntry);
			if ((reshapeData != null) && (reshapeData.newGeo != null))
			{
				Poly3 newPlantArea = reshapeData.newGeo as Poly3;
				if (newPlantArea != null)
				{
					Plane plane = GetRefPlane();
					foreach (Vector3 v in newPlantArea.Points) v.z = plane.GetZHeightAt(v.x, v.y);
					if (plantArea == null)
						plantArea = new Poly3(newPlantArea);
					else
						plantArea.CopyValuesFrom(newPlantArea);
					userSized = true;
					UpdateSolarPlant(false, false, true, false);
				}
			}
		}

		/// <summary>
		/// A clone gets a new identity, and its scene node is given the same GUID. CloneUndo keeps
		/// the identity of the source.
		/// </summary>
		public override object Clone()
		{
			BaseSolarPlant baseSolarPlant = new BaseSolarPlant(this);
			baseSolarPlant.objectGuid = Guid.NewGuid();
			if(baseSolarPlant.visualizationObject != null)
				baseSolarPlant.visualizationObject.GUID = baseSolarPlant.objectGuid;
			return baseSolarPlant;
		}

		public override object CloneUndo()
		{
			return new BaseSolarPlant(this);
		}

		/// <summary>
		/// Throws on null. Offers tasks only for a selected plant; the profile plan task is added
		/// only when the extended properties allow it. Returns true whenever the plant is selected.
		/// </summary>
		public bool AddCustomTasks(CustomTaskList customTasks)
		{
			if (customTasks == null)
			{
				throw new BaseArgumentNullException("customTasks");
			}
			if (this.IsSelected)
			{
				customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuDeleteSolarPanel"), new EventHandler(this.CustomTaskDeleteObject), System.Windows.Forms.Shortcut.None));
				if (this.ExtendedProps != null && this.ExtendedProps.AllowContextProfilePlan)
				{
					customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuCreateProfileLayoutPlan"), new EventHandler(this.CustomTaskExportProfileLayoutPlan), System.Windows.Forms.Shortcut.None));
					return true;
				}
				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Box spanned by two rectangles of plant width and height, given the negated and the
		/// positive panel depth as third argument, placed with the half-depth final transformation;
		/// null without properties.
		/// </summary>
		public Solid CreateSolid()
		{
			BaseSolarPlantProperties plantProps = this.PlantProps;
			BaseSolarPanelProperties panelProps = this.PanelProps;
			if (plantProps == null || panelProps == null)
			{
				return null;
			}
			Poly3 part = Poly3.CreateShapeRectangular(plantProps.GetPlantWidth(panelProps, true), plantProps.GetPlantHeight(panelProps, true), -plantProps.GetPlantDepth(panelProps));
			Poly3 part2 = Poly3.CreateShapeRectangular(plantProps.GetPlantWidth(panelProps, true), plantProps.GetPlantHeight(panelProps, true), plantProps.GetPlantDepth(panelProps));
			Matrix4 finalTransformation = this.GetFinalTransformation(panelProps, true, false);
			part.Transform(finalTransformation);
			part2.Transform(finalTransformation);
			Solid solid = new Solid();
			solid.PolyBox(part, part2);
			return solid;
		}

		#endregion

		#region --- public attributes --------------------------------------

		/// <summary>
		/// Each access searches objectProps by type, so a missing set yields null, and most methods
		/// return early on null.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.SingleSelection)]
		public BaseSolarPlantProperties PlantProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(BaseSolarPlantProperties)) as BaseSolarPlantProperties;
			}
		}

		[AssignableProperty(typeof(ResourceHelper), "strElementProps", AssignablePropertyType.SingleSelection)]
		public BaseSolarPanelProperties PanelProps
		{
			get
			{
				return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseSolarPanelProperties;
			}
		}

		/// <summary>
		/// The setter removes every extended property set, stepping the index back after each
		/// removal so no entry is skipped. It then adds the new set and refreshes the cached type.
		/// </summary>
		public IExtendedPlantProperties ExtendedProps
		{
			get
			{
				return objectProps.GetTypedObject(plantPropsType) as IExtendedPlantProperties;
			}
			set
			{
				for (int i = 0; i < objectProps.Count; i++)
				{
					BaseProperties props = objectProps[i];
					if (props is IExtendedPlantProperties)
					{
						objectProps.Remove(props);
						i--;
					}
				}
				objectProps.Add(value as BaseProperties);
				SolarPlantPlantTypeCollect();
			}
		}

		public Poly3 PlantArea { get { return plantArea; } }

		public Poly3List PlantHoles { get { return plantHoles; } }

		public Poly3List UserPlantHoles { get { return userPlantHoles; } }

		public Poly3ExList ElementRep { get { return elementRep; } }

		public bool UserSized { get { return userSized; } }
		#endregion

		#region --- public methods -----------------------------------------

		/// <summary>
		/// Central refresh used by constructors, dialogs, moves and reshape. Flags select what is
		/// reloaded and whether the geometry is rebuilt or only placed again. A missing file leaves
		/// the previous template in place. After reloading, the module contour, symbol, size and
		/// file info are read from the module node.
		/// </summary>
		public void UpdateSolarPlant(bool reloadElementFile, bool reloadMountingFiles,
			bool constructSolidGeometry, bool onReconstructSolidGeometry)
		{
			BaseSolarPanelProperties panelProps = PanelProps;
			BaseSolarPlantProperties plantProps = PlantProps;

			if ((panelProps == null) || (plantProps == null)) return;

			if (reloadElementFile)
			{
				LoadSceneNode(ref elementNode, panelProps.ObjectFile);
			}
			// Fallback chain: the extended properties may replace a missing module, then a default
			// module file under the configured default path is tried.
			if (elementNode == null)
			{
				IExtendedPlantProperties eProps = ExtendedProps;
				if (eProps != null)
				{
					eProps.ReplaceMissingModule(panelProps);
					LoadSceneNode(ref elementNode, panelProps.ObjectFile);
				}
				if (elementNode == null)
				{
					panelProps.ObjectFile = Path.Combine(GlobalConfig.AECPaths.GetDefaultPath(), @"Solar\Flat\76x152.cyg");
					LoadSceneNode(ref elementNode, panelProps.ObjectFile);
				}
			}
			// Mounting files are reloaded only when the plant has a mounting construction;
			// otherwise materials are not recollected for them either.
			reloadMountingFiles = reloadMountingFiles && plantProps.MountingData.HasMountingConstruction;
			if (reloadMountingFiles)
			{
				LoadSceneNode(ref endClampNode, plantProps.MountingData.EndClampFile);
				LoadSceneNode(ref midClampNode, plantProps.MountingData.MidClampFile);
				LoadSceneNode(ref railClampNode, plantProps.MountingData.RailClampFile);
				LoadSceneNode(ref shimNode, plantProps.MountingData.ShimFile);
				LoadSceneNode(ref roofHookNode, plantProps.MountingData.RoofHookFile);
			}
			if (reloadElementFile)
			{
				this.panelContour = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(this.elementNode);
				PersistentSymbol persistentSymbol = SymbolLoader.ReadSymbolChunkFromSceneNode(this.elementNode);
				if (persistentSymbol != null)
				{
					this.panelSymbol = persistentSymbol.V2DObjects;
				}
				// Measured right after loading, before AllocateElementRep scales the node.
				objectSize = elementNode.GetWorldExtends();
				panelProps.UpdateObjectFileInfoFromSceneNode(elementNode);
			}
			if (reloadElementFile || reloadMountingFiles)
			{
				SolarPlantMaterialCollect();
			}
			if (constructSolidGeometry)
			{
				ConstructSolidGeometry();
			}
			else
			{
				ApplyTransformation();
			}
		}

		/// <summary>
		/// Order matters: axes, outline and holes must be current before the grid is computed. The
		/// mounting result must exist before ConstructMounting reads it. The old visualization is
		/// disposed before a new group node with this object's GUID replaces it. Modules are placed
		/// before the mounting result is computed.
		/// </summary>
		public void Rebuild()
		{
			if (parentRoofCrease != null)
			{
				CollectRafterAxes();
				if (!userSized)
				{
					CollectSurface();
				}
				UnifyHoles();
			}
			BaseSolarPlantProperties plantProps = PlantProps;
			BaseSolarPanelProperties panelProps = PanelProps;
			if (plantProps == null || panelProps == null) return;
			Matrix4 finalTransformation = GetFinalTransformation(panelProps, true, true);
			IExtendedPlantProperties eProps = ExtendedProps;
			if (eProps != null) eProps.BeforeRebuild(rafterAxes, finalTransformation);
			if (visualizationObject != null) DisposeVisualizationObject(true);
			visualizationObject = SceneManager.CreateGroupNode();
			visualizationObject.GUID = objectGuid;
			// With MaxModules the module count is first derived from the outline, then the grid is
			// computed.
			if (plantProps.MaxModules) plantProps.ComputeNumberOfModules(panelProps, plantArea, finalTransformation);
			plantProps.ComputeGridAndAreas(panelProps, plantArea, plantHoles, finalTransformation, rafterAxes, false);
			if (eProps != null) eProps.CheckMountingResult(panelProps, plantProps, rafterAxes, parentDepthOffset, finalTransformation);
			AllocateElementRep(plantProps, panelProps);
			if (eProps != null) eProps.ComputeMountingResult(panelProps, plantProps, rafterAxes, parentDepthOffset, finalTransformation);
			else plantProps.ComputeMountingResult(panelProps, rafterAxes, parentDepthOffset, finalTransformation);
			ConstructMounting(plantProps, panelProps);
			visualizationObject.Selectable = true;
			visualizationObject.LockDispose = true;
		}

		/// <summary>
		/// Collects the outline on demand; returns null when there is still no valid outline.
		/// </summary>
		public Plane GetReferencePlane()
		{
			if (plantArea == null)
				CollectSurface();
            if (plantArea == null || !plantArea.IsValid) return null;
			return plantArea.GetPolygonPlane();
		}

		public Matrix4 GetTransformation()
		{
			return GetFinalTransformation(PanelProps, false, false);
		}
		/// <summary>
		/// Returns a list of panel bounding boxes in world coordinates
		/// </summary>
		/// <param name="allGridFields">If true, all panel positions are taken into account. Otherwise, only those
		/// panel positions are taken into account which haven't been marked as "no element"</param>
		public Poly3List GetPanelPolys(bool allGridFields)
		{
			Poly3List ret = new Poly3List();
			BaseSolarPlantProperties plantProps = PlantProps;
			BaseSolarPanelProperties panelProps = PanelProps;
			if (plantProps == null || panelProps == null) return ret;
			try
			{
				Matrix4 finalTransformation = GetFinalTransformation(panelProps, false, false);
				double plantWidth = plantProps.GetPlantWidth(panelProps, false);
				double plantHeight = plantProps.GetPlantHeight(panelProps, false);
				double panelWidth = panelProps.Width;
				double panelHeight = panelProps.Height;
				Poly2 rect = Poly2.CreateShapeRectangular(panelWidth, panelHeight);
				Vector2 pos = new Vector2();
				for (int cx = 0; cx < plantProps.CountX; cx++)
				{
					for (int cy = 0; cy < plantProps.CountY; cy++)
					{
						// Only automatically excluded fields are skipped; fields the user switched
						// off still count. For three 1.0 wide panels spaced 0.2 with a plant width
						// of 3.4 and no offset, the centers are -1.2, 0 and 1.2.
						if ((allGridFields) || !FlagSet.AnyFlagsSet(plantProps.MountingGrid[cx, cy], MountingGridFieldFlags.AutoNoElement))
						{
							pos.x = -0.5 * plantWidth + panelWidth * (cx + 0.5) + plantProps.DistanceX * cx + plantProps.Offset.x;
							pos.y = -0.5 * plantHeight + panelHeight * (cy + 0.5) + plantProps.DistanceY * cy + plantProps.Offset.y;
							Poly3 poly = new Poly3(rect);
							poly.Translate(pos.x, pos.y, 0);
							poly.Transform(finalTransformation);
							ret.Add(poly);
						}
					}
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
			return ret;
		}

		/// <summary>
		/// Maps a world point into plant-local coordinates, finds its grid field and flips
		/// UserNoElement. It returns false outside the grid, on automatically excluded fields and
		/// on errors. No rebuild happens here.
		/// </summary>
		public bool TogglePanelState(Vector3 pos)
		{
			Vector3 spacePoint = new Vector3(pos);
			BaseSolarPlantProperties plantProps = PlantProps;
			BaseSolarPanelProperties panelProps = PanelProps;
			if (plantProps == null || panelProps == null) return false;
			try
			{
				Matrix4 matrix = GetFinalTransformation(panelProps, false, false).Inverse();
				int index;
				int index2;
				Vector3 vector = spacePoint.Transformed(matrix);
				if (!plantProps.GetGridFieldIndex(panelProps, vector.x, vector.y, out index, out index2, false)) return false;
				if (index < 0 || index >= plantProps.CountX || index2 < 0 || index2 >= plantProps.CountY) return false;
				int flags = (int)plantProps.MountingGrid[index, index2];
				if (FlagSet.AnyFlagsSet(flags, MountingGridFieldFlags.AutoNoElement)) return false;
				if (FlagSet.AnyFlagsSet(flags, MountingGridFieldFlags.UserNoElement))
				{
					FlagSet.RemoveFlag(ref flags, (int)MountingGridFieldFlags.UserNoElement);
				}
				else
				{
					FlagSet.SetFlag(ref flags, (int)MountingGridFieldFlags.UserNoElement);
				}
				plantProps.MountingGrid[index, index2] = (MountingGridFieldFlags)flags;
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
				return false;
			}
			// True is returned only when the cell was toggled.
			return true;
		}

		/// <summary>
		/// Reparents to the given roof when it differs and is non-null, then validates the crease
		/// at the current position.
		/// </summary>
		public void SetParentRoof(AECRoofElement parentRoof)
		{
			IAECElement currentParent = this.Parent;
			Vector3 pos = transformation.ExtractTranslate();
			ObjectDetectionArgs odArgs = new ObjectDetectionArgs();
			odArgs.IncludeTypes.Add(typeof(BaseRoof));
			odArgs.IncludeTypes.Add(typeof(BaseDormer));
			odArgs.ActiveFoil = this.objectFoil;
			if ((currentParent != parentRoof) && (parentRoof != null))
			{
				parentRoof.AddChildElement(this, false);
			}
			ValidateParentRoof();
		}

		#endregion

		#region --- private methods ----------------------------------------

		/// <summary>
		/// Uses only the first surface of the crease, lifted by the roof level Z and shrunk by
		/// AreaBorder. It does nothing while loading, without a crease or when there are no
		/// surfaces.
		/// </summary>
		private void CollectSurface()
		{
			if (parentRoofCrease == null || !this.applySolidTransform) return;
			Poly3List surfaces = parentRoofCrease.GetSurfaces();
			if (surfaces == null || surfaces.Count == 0) return;
			Vector3 refPos = new Vector3(0, 0, parentRoofCrease.ParentRoofElement.GetLevelZ());
			plantArea = new Poly3(surfaces[0]);
			plantArea.Translate(refPos);
			plantArea.MoveEdgesParallel(-PlantProps.AreaBorder);
		}

		/// <summary>
		/// Rebuilds plantHoles from scratch for each call. Surfaces with rungs are skipped
		/// entirely. Inner holes tagged as roof windows are left out, because the crease's window
		/// list adds windows separately as top-view outlines projected onto the surface plane.
		/// </summary>
		private void UnifyHoles()
		{
			if (parentRoofCrease == null) return;
			Poly3List surfaces = parentRoofCrease.GetSurfaces();
			if (surfaces == null || surfaces.Count == 0) return;
			Vector3 refPos = new Vector3(0, 0, parentRoofCrease.ParentRoofElement.GetLevelZ());
			if (plantHoles == null)
				plantHoles = new Poly3List();
			else
				plantHoles.Clear();
			foreach (Poly3 poly in surfaces)
			{
				CyRoofSurface surf = (CyRoofSurface)poly;
				if (surf.Rungs != null) continue;
				if (surf.Holes == null) continue;
				foreach (Poly3 poly2 in surf.Holes)
				{
					CyRoofSurface innerSurf = (CyRoofSurface)poly2;
					if(((Poly3W)innerSurf).Tag is BaseRoofWindow) continue;
					if (innerSurf != null && innerSurf.IsValid) plantHoles.Add(new Poly3(innerSurf));
				}

				RoofCrease crease = surf.Crease != null ? surf.Crease.CreaseDataReference as RoofCrease : null;
				if (crease != null && crease.RoofWindowList != null && crease.RoofWindowList.Count > 0)
				{
					Plane pl = surf.GetPolygonPlane();
					foreach (BaseOpening window in crease.RoofWindowList)
					{
						BaseRoofWindow roofWindow = (BaseRoofWindow)window;
						Poly3 polyWindow = roofWindow.GetTopViewPoly();
						polyWindow.Transform(roofWindow.Transformation.Matrix);
						foreach (Vector3 v in polyWindow.Points) v.z = pl.GetZHeightAt(v.x, v.y);
						plantHoles.Add(polyWindow);
					}
				}
			}
			plantHoles.Translate(refPos);
			// User holes are appended after the level translation and are not moved.
			if (userPlantHoles != null) plantHoles.AddRange(userPlantHoles); else userPlantHoles = new Poly3List();
		}

		/// <summary>
		/// Builds profiles and clamps only when subtype 1 (the mounting) is visible in the first 3D
		/// view. The three axis sets differ only in the two flags passed to CreateProfileSolid.
		/// </summary>
		private void ConstructMounting(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			if (plantProps == null || panelProps == null || visualizationObject == null) return;
			if (!IsSubTypeVisible(1)) return;
			SolidCollList profileSolids = new SolidCollList();
			foreach (Line3 axis in plantProps.MountingResult.ProfileAxesV)
			{
				Solid profileSolid = plantProps.MountingData.CreateProfileSolid(axis, panelProps.Depth, parentDepthOffset, true, false);
				if (profileSolid != null) profileSolids.Add(profileSolid);
			}
			foreach (Line3 axis in plantProps.MountingResult.ProfileAxesH)
			{
				Solid profileSolid = plantProps.MountingData.CreateProfileSolid(axis, panelProps.Depth, parentDepthOffset, false, false);
				if (profileSolid != null) profileSolids.Add(profileSolid);
			}
			foreach (Line3 axis in plantProps.MountingResult.ProfileAxesHLower)
			{
				Solid profileSolid = plantProps.MountingData.CreateProfileSolid(axis, panelProps.Depth, parentDepthOffset, false, true);
				if (profileSolid != null) profileSolids.Add(profileSolid);
			}
			foreach (Solid profileSolid in profileSolids)
			{
				ISceneNode profileNode = profileSolid.VisualizationObject(visualizationMaterials);
				visualizationObject.AddChild(profileNode);
			}
			ConstructClamps(plantProps, panelProps);
			GC.Collect();
			// the finalizers run while this thread waits: under Mono they free X surfaces that this thread's paints share
			GC.WaitForPendingFinalizers();
		}

		/// <summary>
		/// Uses the first 3D view manager among the document's views; without one the subtype
		/// counts as visible.
		/// </summary>
		private bool IsSubTypeVisible(int subType)
		{
			ViewMan3D viewMan3D = null;
			if (objectDocument != null)
			{
				foreach (IView view in objectDocument.Views)
				{
					viewMan3D = view.ViewMap.ViewMan as ViewMan3D;
					if (viewMan3D != null) break;
				}
			}
			return viewMan3D == null || viewMan3D.ViewVisibilities.IsObjectSubTypeVisible(this, subType);
		}

		/// <summary>
		/// Resets the template, then scales it so its extents match the panel, with width and
		/// height swapped for landscape. For example, a model of 1.0 by 1.6 for a portrait panel
		/// 1.0 by 1.7 scales y by 1.0625. A 90 degree turn about Z follows if the scaled extents
		/// still contradict the orientation.
		/// </summary>
		private void AllocateElementRep(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			if (plantProps == null || panelProps == null || visualizationObject == null || plantArea == null) return;
			elementRep.Clear();
			elementNode.TransformControl.Reset();
			if (objectSize != null)
			{
				if (panelProps.Orientation == PanelOrientation.Landscape)
				{
					elementNode.TransformControl.ScaleBy(panelProps.Height / objectSize.x, panelProps.Width / objectSize.y, panelProps.Depth / objectSize.z);
					Vector3 elementSize = elementNode.GetWorldExtends();
					if (elementSize.y > elementSize.x)
					{
						elementNode.TransformControl.Rotate(elementNode.GetWorldPosition(), Vector3.unitZ, 0.5 * Math.PI);
					}
				}
				else
				{
					elementNode.TransformControl.ScaleBy(panelProps.Width / objectSize.x, panelProps.Height / objectSize.y, panelProps.Depth / objectSize.z);
					Vector3 elementSize = elementNode.GetWorldExtends();
					if (elementSize.y < elementSize.x)
					{
						elementNode.TransformControl.Rotate(elementNode.GetWorldPosition(), Vector3.unitZ, 0.5 * Math.PI);
					}
				}
			}
			Poly3Ex poly3sList3 = new Poly3Ex(1);
			poly3sList3.AddContour(Poly3.CreateShapeRectangular(elementNode.WorldBounds.BoxWidth, elementNode.WorldBounds.BoxDepth, 0));
			double modWidth = plantProps.GetPlantWidth(panelProps, false);
			double modHeight = plantProps.GetPlantHeight(panelProps, false);
			double dX2 = panelProps.Width;
			double dY2 = panelProps.Height;
			// A zero anchor height is replaced once by the hook model's height and stored on the
			// properties, which ConstructClamps later uses to scale the hooks.
			if (plantProps.MountingData.AnchorHeight == 0.0 && roofHookNode != null)
			{
				plantProps.MountingData.AnchorHeight = roofHookNode.GetWorldExtends().z;
			}
			// For example, depth offset 0.05, anchor height 0.1 and construction depth 0.04 give
			// 0.09; the shim height is added for top-aligned profiles.
			double panelZDistance = -parentDepthOffset + plantProps.MountingData.AnchorHeight + plantProps.MountingData.MountingConstructionDepth;
			if (plantProps.MountingData.IsProfileTopAligned)
			{
				panelZDistance += plantProps.MountingData.ShimOffset.z;
			}
			Vector3 panelPos = new Vector3();
			for (int cx = 0; cx < plantProps.CountX; cx++)
			{
				for (int cy = 0; cy < plantProps.CountY; cy++)
				{
					if (plantProps.GridFieldHasModule(cx, cy))
					{
						// Same centering formula as GetPanelPolys, plus an optional X offset from
						// the extended properties.
						panelPos.x = -0.5 * modWidth + dX2 * (cx + 0.5) + plantProps.DistanceX * cx + plantProps.Offset.x;
						IExtendedPlantProperties eProps = ExtendedProps;
						panelPos.x += (eProps != null) ? eProps.CalculatePanelOffsetX(GetFinalTransformation(panelProps, false, false), panelPos.x, panelProps.Width, false) : 0;
						panelPos.y = -0.5 * modHeight + dY2 * (cy + 0.5) + plantProps.DistanceY * cy + plantProps.Offset.y;
						panelPos.z = panelZDistance;
						if (elementsVisible)
						{
							ISceneNode sceneNode = elementNode.Clone(false, false);
							sceneNode.Transparent = panelProps.HasTransparentPanel;
							sceneNode.TransformControl.MoveTo(panelPos);
							Vector3 finalPos = sceneNode.GetWorldPosition();
							finalPos.y += panelProps.SlopeCenterOffest;
							// Each module is tilted about X by the panel slope, around its center
							// shifted in y by SlopeCenterOffest; elementRep stays untilted.
							sceneNode.TransformControl.Rotate(finalPos, Vector3.unitX, panelProps.Slope);
							visualizationObject.AddChild(sceneNode);
						}
						Poly3Ex poly3sList2 = (Poly3Ex)poly3sList3.Clone();
						poly3sList2.Translate(panelPos);
						elementRep.Add(poly3sList2);
					}
				}
			}
		}

		/// <summary>
		/// For rafter mounting, the fastening lines are used, or the crease's rafter axis field
		/// when there are none. Other mounting types use the fastening lines only. Without extended
		/// properties the list stays empty, so LastRafterIndex becomes -1.
		/// </summary>
		private void CollectRafterAxes()
		{
			if (parentRoofCrease == null) return;
			rafterAxes.Clear();
			if ((ExtendedProps != null) && (ExtendedProps.MountingType == eRoofCreaseAxisType.rafter))
			{
				rafterAxes.AddRange(parentRoofCrease.GetFasteningLines(ExtendedProps.MountingType));
				if ((rafterAxes.Count == 0) && (parentRoofCrease.RafterAxisField != null))
				{
					for (int i = 0; i < parentRoofCrease.RafterAxisField.Count; ++i)
					{
						rafterAxes.Add(new Line3(parentRoofCrease.RafterAxisField.Item(i).Org, parentRoofCrease.RafterAxisField.Item(i).End));
					}
				}
			}
			else if (ExtendedProps != null)
			{
				rafterAxes.AddRange(parentRoofCrease.GetFasteningLines(ExtendedProps.MountingType));
			}
			PlantProps.LastRafterIndex = rafterAxes.Count - 1;
		}

		/// <summary>
		/// Rotates about X by RefNormalRotationXY, applies the placement, then shifts against
		/// refNormal. Half the panel depth is always taken from PanelProps. For example, depth
		/// 0.04, an on-cladding offset 0.05 and DepthOffset 0.02, with both flags, shift by 0.09.
		/// Returns null without properties.
		/// </summary>
		public Matrix4 GetFinalTransformation(BaseRoofPanelProperties roofPanelProps, bool addHalfPanelDepth, bool addDepthOffset)
		{
			if (roofPanelProps == null) return null;
			Matrix4 ret = Matrix4.RotationX(RefNormalRotationXY);
			ret.PostConcat(transformation.Matrix);
			double depthOffset = addHalfPanelDepth ? 0.5 * PanelProps.Depth : 0.0;
			if (roofPanelProps.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnCladding) depthOffset += parentDepthOffset;
			if (addDepthOffset) depthOffset += roofPanelProps.DepthOffset;
			Vector3 offset = refNormal * -depthOffset;
			ret.PostTranslate(offset);
			return ret;
		}

		/// <summary>
		/// Falls back to the raw placement when no panel properties exist.
		/// </summary>
		private void ApplyTransformation()
		{
			if (visualizationObject == null) return;
			BaseRoofPanelProperties roofPanelProps = RoofPanelProps;
			if (roofPanelProps != null)
				visualizationObject.TransformControl.SetTransform(GetFinalTransformation(roofPanelProps, true, true));
			else
				visualizationObject.TransformControl.SetTransform(transformation);
		}

		/// <summary>
		/// Checks the parent, and if it changed, it updates parent dependent data
		/// </summary>
		private void ValidateParentRoof()
		{
			Vector3 pos = transformation.ExtractTranslate();
			AECRoofElement currentParent = Parent as AECRoofElement;
			if (currentParent != null)
			{
				Vector3 pos2 = new Vector3(pos);
				RoofCrease newParentRoofCrease = currentParent.GetRoofCreaseAtPos(pos2);
				if (newParentRoofCrease == null) return;
				Vector3 refNormal1 = newParentRoofCrease.GetCreaseNormal().Inverted();
				// The plant has changed when the crease differs or its inverted normal no longer
				// matches refNormal.
				bool changed = !newParentRoofCrease.Equals(parentRoofCrease) || !refNormal1.NearEqual(refNormal);
				if (changed)
				{
					// A new crease without a rafter axis field does not count as a change.
					if (newParentRoofCrease.RafterAxisField == null)
					{
						changed = false;
					}
				}
				else
				{
					// The same crease counts as changed once it has a rafter field while no axes
					// have been collected yet.
					if ((rafterAxes.Count == 0) && (newParentRoofCrease.RafterAxisField != null))
					{
						changed = true;
					}
				}
				if ((newParentRoofCrease != parentRoofCrease) || ((rafterAxes.Count == 0) && (newParentRoofCrease.RafterAxisField != null)))
				{
					SetParentRoofCrease(newParentRoofCrease);
				}
				// Without an outline and without a change, the outline is collected without a
				// rebuild.
				if ((plantArea == null) && (!changed))
				{
					CollectSurface();
				}
				// On change, the placement is rebuilt from the crease normal: reset, rotate about
				// Z, move back to the position; then outline, holes and geometry are refreshed.
				if (changed)
				{
					refNormal.CopyValuesFrom(refNormal1);
					transformation.Reset();
					transformation.RotateZ(RefNormalRotationZ);
					transformation.Move(pos2);
					CollectSurface();
					UnifyHoles();
					UpdateSolarPlant(false, false, true, false);
				}
				else
				{
					// If the crease lookup adjusted pos2, the placement, opening solid and scene
					// node are shifted by the difference.
					if (!pos.NearEqual(pos2))
					{
						Vector3 moveBy = pos2 - pos;
						if (openingSolid != null) openingSolid.Translate(moveBy);
						if (visualizationObject != null) visualizationObject.TransformControl.MoveBy(moveBy);
						transformation.Move(moveBy);
					}
				}
			}
		}

		/// <summary>
		/// Copies a node subtree for a new plant and gives the copy this object's GUID and dispose
		/// lock; null stays null.
		/// </summary>
		private ISceneNode SubtreeCopy(ISceneNode source)
		{
			ISceneNode ret = null;

			if (source != null)
			{
				ret = source.Clone(true, false);
				ret.GUID = ObjectGuid;
				ret.Selectable = true;
				ret.LockDispose = true;
			}
			return ret;
		}

		/// <summary>
		/// A missing or empty file name keeps the current node. Otherwise the old node is unlocked
		/// and disposed first, so a failed load leaves null. A loaded node is centered and locked
		/// against disposal.
		/// </summary>
		private void LoadSceneNode(ref ISceneNode sceneNode, string fileName)
		{
			if (string.IsNullOrEmpty(fileName) || !System.IO.File.Exists(fileName)) return;
			try
			{
				if (sceneNode != null)
				{
					sceneNode.LockDispose = false;
					SceneManager.DisposeSceneNode(sceneNode);
					sceneNode = null;
				}
				sceneNode = SceneManager.LoadSceneNode(fileName);
				sceneNode.HardCenterObject();
				sceneNode.Selectable = true;
				sceneNode.LockDispose = true;
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// The base material always comes first, followed by the materials of each loaded node in a
		/// fixed order.
		/// </summary>
		private void SolarPlantMaterialCollect()
		{
			ClearVisualizationMaterials();
			baseMaterial = baseMaterialCreate();
			visualizationMaterials.Add(baseMaterial);
			if (elementNode != null) elementNode.ExtractMaterials(visualizationMaterials);
			if (endClampNode != null) endClampNode.ExtractMaterials(visualizationMaterials);
			if (midClampNode != null) midClampNode.ExtractMaterials(visualizationMaterials);
			if (railClampNode != null) railClampNode.ExtractMaterials(visualizationMaterials);
			if (roofHookNode != null) roofHookNode.ExtractMaterials(visualizationMaterials);
			if (shimNode != null) shimNode.ExtractMaterials(visualizationMaterials);
		}

		/// <summary>
		/// Each part type is placed only when its template and offset exist. The offset z includes
		/// half the part's box height. A bool tag on an end clamp turns it 180 degrees and mirrors
		/// its x offset, and a double tag adds a Z rotation. With top-aligned profiles, clamps are
		/// lifted by the shim height and a shim is set at the same position.
		/// </summary>
		private void ConstructClamps(BaseSolarPlantProperties plantProps, BaseSolarPanelProperties panelProps)
		{
			try
			{
				if (endClampNode != null && plantProps.MountingData.EndClampOffset != null)
				{
					foreach (Vector3 endClampPosition in plantProps.MountingResult.EndClampPositions)
					{
						ISceneNode sceneNode = endClampNode.Clone(false, false);
						sceneNode.HardCenterObject();
						bool doFlip = (endClampPosition.Tag is bool) ? (bool)endClampPosition.Tag : false;
						if (doFlip) sceneNode.TransformControl.RotateZ(Math.PI);
						double doTurn = (endClampPosition.Tag is double) ? (double)endClampPosition.Tag : 0.0;
						if (!Util.NearZero(doTurn)) sceneNode.TransformControl.RotateZ(doTurn);
						sceneNode.TransformControl.MoveBy(doFlip ? -plantProps.MountingData.EndClampOffset.x
							: plantProps.MountingData.EndClampOffset.x, plantProps.MountingData.EndClampOffset.y,
							plantProps.MountingData.EndClampOffset.z + 0.5 * sceneNode.WorldBounds.BoxHeight);
						sceneNode.TransformControl.MoveBy(endClampPosition);
						sceneNode.TransformControl.Rotate(sceneNode.GetWorldPosition(), Vector3.unitX, panelProps.Slope);
						visualizationObject.AddChild(sceneNode);
						if (plantProps.MountingData.IsProfileTopAligned && shimNode != null)
						{
							if (plantProps.MountingData.ShimOffset != null)
							{
								sceneNode.TransformControl.MoveBy(0, 0, plantProps.MountingData.ShimOffset.z);
							}
							ISceneNode shim = shimNode.Clone(false, false);
							shim.HardCenterObject();
							shim.TransformControl.MoveBy(0, 0, 0.5 * shim.WorldBounds.BoxHeight);
							shim.TransformControl.MoveBy(endClampPosition);
							visualizationObject.AddChild(shim);
						}
					}
				}
				if (midClampNode != null && plantProps.MountingData.MidClampOffset != null)
				{
					foreach (Vector3 midClampPosition in plantProps.MountingResult.MidClampPositions)
					{
						ISceneNode sceneNode = midClampNode.Clone(false, false);
						sceneNode.HardCenterObject();
						double doTurn = (midClampPosition.Tag is double) ? (double)midClampPosition.Tag : 0.0;
						if (!Util.NearZero(doTurn)) sceneNode.TransformControl.RotateZ(doTurn);
						sceneNode.TransformControl.MoveBy(plantProps.MountingData.MidClampOffset.x,
							plantProps.MountingData.MidClampOffset.y,
							plantProps.MountingData.MidClampOffset.z + 0.5 * sceneNode.WorldBounds.BoxHeight);
						sceneNode.TransformControl.MoveBy(midClampPosition);
						// Raises mid clamps by the panel depth minus their own height.
						double z = panelProps.Depth - sceneNode.WorldBounds.BoxHeight;
						sceneNode.TransformControl.MoveBy(0, 0, z);
						sceneNode.TransformControl.Rotate(sceneNode.GetWorldPosition(), Vector3.unitX, panelProps.Slope);
						visualizationObject.AddChild(sceneNode);
						if (plantProps.MountingData.IsProfileTopAligned && shimNode != null)
						{
							if (plantProps.MountingData.ShimOffset != null)
							{
								sceneNode.TransformControl.MoveBy(0, 0, plantProps.MountingData.ShimOffset.z);
							}
							ISceneNode shim = shimNode.Clone(false, false);
							shim.HardCenterObject();
							shim.TransformControl.MoveBy(0, 0, 0.5 * shim.WorldBounds.BoxHeight);
							shim.TransformControl.MoveBy(midClampPosition);
							visualizationObject.AddChild(shim);
						}
					}
				}
				if (railClampNode != null && plantProps.MountingData.RailClampOffset != null)
				{
					foreach (Vector3 railClampPosition in plantProps.MountingResult.RailClampPositions)
					{
						ISceneNode sceneNode = railClampNode.Clone(false, false);
						sceneNode.HardCenterObject();
						double doTurn = (railClampPosition.Tag is double) ? (double)railClampPosition.Tag : 0.0;
						if (!Util.NearZero(doTurn)) sceneNode.TransformControl.RotateZ(doTurn);
						sceneNode.TransformControl.MoveBy(plantProps.MountingData.RailClampOffset.x,
							plantProps.MountingData.RailClampOffset.y,
							plantProps.MountingData.RailClampOffset.z + 0.5 * sceneNode.WorldBounds.BoxHeight);
						sceneNode.TransformControl.MoveBy(railClampPosition);
						visualizationObject.AddChild(sceneNode);
					}
				}
				if (roofHookNode != null && plantProps.MountingData.RoofHookOffset != null)
				{
					// The scale is reset first so repeated rebuilds don't compound it; a 0.12 high
					// hook with an anchor height of 0.09 gets a z factor of 0.75.
					roofHookNode.TransformControl.ResetScale();
					double roofHookHeight = roofHookNode.GetWorldExtends().z;
					double zFactor = plantProps.MountingData.AnchorHeight / roofHookHeight;
					roofHookNode.TransformControl.ScaleBy(1, 1, zFactor);
					foreach (Vector3 anchorPosition in plantProps.MountingResult.AnchorPositions)
					{
						ISceneNode sceneNode = roofHookNode.Clone(false, false);
						sceneNode.HardCenterObject();
						sceneNode.TransformControl.RotateZ(plantProps.MountingData.RoofHookRotation);
						sceneNode.TransformControl.MoveBy(plantProps.MountingData.RoofHookOffset.x,
							plantProps.MountingData.RoofHookOffset.y,
							plantProps.MountingData.RoofHookOffset.z + 0.5 * sceneNode.WorldBounds.BoxHeight);
						sceneNode.TransformControl.MoveBy(anchorPosition);
						visualizationObject.AddChild(sceneNode);
					}
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Null when no extended property set is present.
		/// </summary>
		private void SolarPlantPlantTypeCollect()
		{
			plantPropsType = null;
			foreach (BaseProperties p in objectProps)
			{
				if (p is IExtendedPlantProperties)
				{
					plantPropsType = p.GetType();
					return;
				}
			}
		}

		#region Event Handler

		/// <summary>
		/// Finds the plugin type by name at run time and invokes its CreatePlantView on the first
		/// loaded plugin of that type; a missing type is logged.
		/// </summary>
		private void CustomTaskOpenPlantView(object sender, EventArgs e)
		{
			try
			{
				Type baseType = Type.GetType("Torvolio.PlugIns.SolarCalnovia.SolarCalnovia, SolarCalnovia");
				if (baseType == null)
				{
					Logging.Log(this, "OnCreatePlantView", "Missing Solar-Plugin-Type!", LoggingType.Error);
					return;
				}
				foreach (PlugInData data in CyPlugInHost.PlugIns)
				{
					if ((data.PlugIn != null) && (data.PlugIn.GetType().Equals(baseType)))
					{
						baseType.InvokeMember("CreatePlantView",
							BindingFlags.InvokeMethod, null, data.PlugIn,
							new object[] { this.Document, this });
						break;
					}
				}
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex);
			}
			ViewManTopView vm3d = Application.ActiveViewMan as ViewManTopView;
			if (vm3d == null)
			{
				foreach (ViewMan vm in objectDocument.ViewManContainer)
				{
					vm3d = vm as ViewManTopView;
					if (vm3d != null) break;
				}
				return;
			}
		}

		/// <summary>
		/// Forwards to the extended properties' EditModulLayout; without them nothing happens.
		/// </summary>
		private void CustomTaskDeleteObject(object sender, EventArgs e)
		{
			IExtendedPlantProperties eProps = ExtendedProps;
			if (eProps != null) eProps.EditModulLayout();
		}

		private void CustomTaskExportProfileLayoutPlan(object sender, EventArgs e)
		{
			if (ExtendedProps != null) ExtendedProps.CreateProfilePlan();
		}

		#endregion

		/// <summary>
		/// Circle of markerRadius with two diagonals. w equals r divided by the square root of 2,
		/// so the diagonal ends lie on the circle: about 0.0424 for 0.06.
		/// </summary>
		private static Line2List CreateCalloutSymbol()
		{
			Line2List ret = new Circle2(Vector2.zeroVector, markerRadius).Discretize(vcRes, true).GetEdges();
			double w = markerRadius / Math.Sqrt(2);
			ret.Add(new Line2(-w, -w, w, w));
			ret.Add(new Line2(-w, w, w, -w));
			return ret;
		}

		private static IMaterial baseMaterialCreate()
		{
			IMaterial ret = SceneManager.CreateBaseMaterial();
			ret.BaseColor = new Color4(Color.Gray);
			ret.DiffuseIntensity = 0.8;
			return ret;
		}

		/// <summary>
		/// Without a unit, uses three decimals and "m", so 12.5 becomes "12.500m".
		/// </summary>
		private static string FormatMeterLengthString(double value)
		{
			if (unitMeter != null)
				return unitMeter.FormatValue(value, true);
			else
				return String.Format("{0:F3}{1}", value, "m");
		}
        public static ISolarPlantBuilder SolarPlantbuilder = null;
		#endregion

		#region Constants

		/// <summary>
		/// Both statics are initialized once, when the type is first used; callout is the shared
		/// template copied by Insert2DRep.
		/// </summary>
		private static readonly Unit unitMeter = Application.Settings.Unit.Units[1];
		private static readonly Line2List callout = CreateCalloutSymbol();

		#endregion
		#region IPartsList Members

		/// <summary>
		/// First parts list property set in objectProps, or null.
		/// </summary>
		public PartsListProperties PartsListProps
		{
			get {
				return this.objectProps.OfType<PartsListProperties>().FirstOrDefault();
			}
		}

		public void CreatePartsList()
		{
			
		}

		/// <summary>
		/// Gets the name of the SolarPlant-PartsList Object
		/// </summary>
		public string Name
		{
			get
			{
				if (this.PlantProps != null)
					return PlantProps.ObjectName;
				else
					return null;
			}
		}

		#endregion

		/// <summary>
		/// Reloads all files after the group is dissolved and reapplies the transformation without
		/// rebuilding.
		/// </summary>
		public override void AfterGroupDissolved()
		{
			base.AfterGroupDissolved();

			this.UpdateSolarPlant(true, true, false, true);
		}
	}
	#endregion
}
