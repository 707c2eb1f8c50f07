using System;
using System.Collections;
using System.Runtime.Serialization;

using Brivelin.CyCore;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Serialization;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.UndoRedo;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.IO;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Collections;
using Brivelin.CyVisu.Files;
using Brivelin.CyVisu.Public;
using Brivelin.CyAEC.Elements.Roof;
using Brivelin.CyAEC.Elements.RoofPanels;
using Brivelin.CyCore.Geometry.CSG;

namespace Brivelin.CyAEC.Elements
{
	/// <summary>
	/// A base class for solar panels.
	/// </summary>
	[Serializable]
	public class BaseSolarPanel : BaseRoofPanel
	{
		/// <summary>
		/// The dimensions of the unscaled 3d model.
		/// </summary>
		protected Vector3 objectSize;

		/// <summary>
		/// The name of the 3d model file last loaded.
		/// </summary>
		protected string latestObjectFile;

		/// <summary>
		/// Creates a BaseSolarPanel.
		/// </summary>
		/// <param name="doc">The document that contains this object.</param>
		/// <param name="insertionParent">The parent object, if any.</param>
		/// <param name="transformation">The local coordinate system.</param>
		/// <param name="referenceNormal">A normal vector that is perpendicularly to the roof surface corresponding to the <code>transformation</code>.</param>
		/// <param name="propsList">The list of the properties.</param>
		/// <param name="previewObject">Specifies whether this object is already part of the document or just a preview for insertion.</param>
		public BaseSolarPanel(
			Document doc,
			AECElement insertionParent,
			Transform3D transformation,
			Vector3 referenceNormal,
			IList propsList,
			bool previewObject)
			: base(doc, null, transformation, referenceNormal)
		{
			// Only property sets whose base object type is exactly BaseSolarPanel and whose sub
			// type is 0 are taken over; entries that are not BaseProperties are skipped.
			Type panelProps = typeof(BaseSolarPanel);

			foreach (object o in propsList)
			{
				BaseProperties props = o as BaseProperties;
				if ((props != null &&
					props.BaseObjectType == panelProps) &&
					(props.BaseObjectSubType == 0))
				{
					// A preview shares the caller's property objects so edits show at once, while
					// a real insertion gets its own clones so later changes to the list do not
					// leak into the placed panel.
					objectProps.Add(previewObject ? props : (BaseProperties)props.Clone());
				}
			}

			// The insertion parent is set only for the first roof crease validation and the
			// initial build, then cleared again, so the roof face under the panel can drive its
			// normal before the panel is really attached.
			SetInsertionParent(insertionParent);
			OnParentChanged();

			// Reloads the model file and builds solid geometry; this must come after
			// OnParentChanged so the scale and depth offset use the crease normal just found.
			UpdateSolarPanel(true, true, false);

			SetInsertionParent(null);
		}

		/// <summary>
		/// Copy constructor (used for undo and clone operations).
		/// </summary>
		/// <param name="source">S Tthe object to copy from.</param>
		public BaseSolarPanel(BaseSolarPanel source)
			: base(source)
		{
			// The clone shares mesh and texture data with the source but gets its own materials,
			// so material edits on an undo copy do not change the live panel.
			if (source.visualizationObject != null)
			{
				// Clone the original object but use False for the clone flags in
				// order to save memory by sharing all mesh and texture data and
				// use True for the Material flag because we need a deep copy of
				// all materials.
				visualizationObject = (CompoundNode)source.visualizationObject.Clone(true, false);

				// Make sure the clone has the same object id like the ojbect on
				// wich we operate. Otherwise the visu object wouldn't be found on
				// mutations.
				visualizationObject.GUID = ObjectGuid;

				// Deactivate the dispose-Method of every clone of the original
				// 'visualizationObject' to avoid that the clones will be disposed
				// when the 'visualizationObject' on the original oeprator will be
				// disposed. Due to that undo operations can work properly.
				visualizationObject.Selectable = true;
				// LockDispose keeps this shared node alive when the source panel disposes its
				// visualization object, which undo copies still rely on.
				visualizationObject.LockDispose = true;
			}
			else
			{
				visualizationObject = null;
			}

			// Refresh the core material list with a deep copy of each material
			// from the visualization object.
			ClearVisualizationMaterials();

			// The material list is rebuilt from this copy's own node; with no node it stays empty
			// after being cleared.
			if (visualizationObject != null)
			{
				visualizationObject.ExtractMaterials(visualizationMaterials);
			}

			// The size vector is cloned so that a later reload on either panel cannot change the
			// other's unscaled size.
			if (source.objectSize != null)
			{
				objectSize = (Vector3)source.objectSize.Clone();
			}
			else
			{
				objectSize = null;
			}

			// Copying the last loaded file name lets the copy keep its materials if it is later
			// reloaded from the same file.
			latestObjectFile = source.latestObjectFile;
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info">The SerializationInfo that provides access to the serialized data.</param>
		/// <param name="context">The StreamingContext.</param>
		protected BaseSolarPanel(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{

		}

		#region Properties

		/// <summary>
		/// Gets the deriving properties.
		/// </summary>
		public override BaseRoofPanelProperties RoofPanelProps
		{
			// Looked up by the solar panel property type but returned as the roof panel base type;
			// the result is null if the list holds no such entry.
			get { return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseRoofPanelProperties; }
		}

		/// <summary>
		/// Gets the deriving properties.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Common)]
		public BaseSolarPanelProperties SolarPanelProps
		{
			get { return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseSolarPanelProperties; }
		}

		/// <summary>
		/// Gets the deriving properties.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.Representation)]
		public override RoofPanelRepresentationProperties RepresentationProps
		{
			get { return objectProps.GetTypedObject(typeof(RoofPanelRepresentationProperties)) as RoofPanelRepresentationProperties; }
		}

		/// <summary>
		/// Gets the dimensions of the unscaled 3d model.
		/// </summary>
		public Vector3 ObjectSize
		{
			get { return objectSize; }
		}

		#endregion

		#region AECElement overridden methods

		/// <summary>
		/// Called by the Document whenever any of the Document's assignable properties has changed.
		/// </summary>
		/// <param name="eventArgs">Provides information which property has changed.</param>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			// Without change details the panel is rebuilt fully, including reloading the model
			// file.
			if (eventArgs == null ||
				eventArgs.EventArgs == null)
			{
				UpdateSolarPanel(true, true, false);
				return;
			}

			switch (eventArgs.EventArgs.Reason)
			{
				// A change by the user keeps the loaded model and only rebuilds geometry; an
				// override reloads the file as well, and any other reason changes nothing.
				case DialogChangeReason.ByUser:
					UpdateSolarPanel(false, true, false);
					break;
				case DialogChangeReason.Overridden:
					UpdateSolarPanel(true, true, false);
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// Inserts the object's visualization object into the ViewMan3D.
		/// Called from within Tree.Insert (for every object that
		/// supports the IInteractiveObject3D interface.
		/// </summary>
		/// <param name="viewMan">The 'ViewMan3D' to/from which the 3d-instances of this object are inserted/removed.</param>
		public override void Insert3DRep(ViewMan3D viewMan)
		{
			// Nothing is inserted when the panel is hidden, has no node yet or the node has empty
			// bounds.
			if (IsInvisibleByMutator())
				return;

			ISceneNode so = GetVisualizationObject();
			// Empty world bounds mean the model loaded nothing visible; inserting it would leave
			// an object that cannot be picked.
			if (so == null || so.WorldBounds.Empty)
			{
				return;
			}

			// apply some object attributes to the scene object before inserting
			so.Selected = objectSelected;
			so.Highlighted = objectHighlighted;
			viewMan.InsertVisualizationObject(this, so);
		}

		/// <summary>
		/// Gets this object's tooltip info.
		/// </summary>
		/// <returns>The tooltip info for this object.</returns>
		public override ObjectToolTipInfo GetToolTipInfo()
		{
			ObjectToolTipInfo info = null;

			// Try to get tool tip text from the object's visu node.
			if (visualizationObject != null && visualizationObject.NonVisualChunks != null)
			{
				foreach (FileChunk chunk in visualizationObject.NonVisualChunks)
				{
					// Every info chunk is read in turn, so when several exist the last one that
					// decodes wins.
					if (chunk.ChunkID == BrivelinChunkIDs.CYG_CHUNK_ID_INFO)
					{
						CygFileInfo fileInfo = CygFile.DecodeInfoChunk(chunk);
						if (fileInfo != null)
						{
							info = new ObjectToolTipInfo();
							info.ToolTipTitle = fileInfo.ToolTipTitle;
							info.ToolTipText = fileInfo.ToolTipText;
							if (fileInfo.ToolTipImage != null)
							{
								// The image is cloned before the decoded info is disposed, so the
								// tooltip keeps a valid image.
								info.ToolTipImage = (System.Drawing.Image)fileInfo.ToolTipImage.Clone();
							}
							fileInfo.Dispose();
						}
					}
				}
			}

			// Use our base class implementation if we do not have any tool tip from our visu object.
			if (info == null || info.IsEmpty)
			{
				info = base.GetToolTipInfo();
			}

			return info;
		}

		#endregion

		#region BaseObject overridden methods

		/// <summary>
		/// Gets the default mutation cursor for this object.
		/// </summary>
		/// <param name="modification">The prospective modification</param>
		/// <param name="tool">The Tool requesting the cursor.</param>
		/// <param name="refPoint">The reference point in view coordinates.</param>
		/// <returns>The default mutation cursor for this object.</returns>
		public override Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
		{
			return new CursorBaseObject(tool, this, refPoint);
		}

		/// <summary>
		/// Applies initial changes to the document's undo-entry before update is called.
		/// </summary>
		protected override void InitializeUpdateUndo()
		{
			if (objectDocument != null &&
				objectDocument.DocUndoManager != null)
			{
				// The whole roof tree is recorded rather than just this panel, because a change
				// may realign the panel on another crease of its root.
				AECElement root = GetRoot();

				objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.Generic, GetTypeName(TypeNameCase.SingularNominative));
				objectDocument.DocUndoManager.AddElement(root);
			}
		}

		/// <summary>
		/// Moves the object.
		/// </summary>
		/// <param name="translation">The translation</param>
		/// <param name="createUndoEntry">Specifies whether an undo entry must be created</param>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);

			// Every move, rotate, mirror and transform ends by realigning the panel to the roof
			// crease at its new position, since that position may lie on a different roof face.
			ValidateRoofCrease();
		}

		/// <summary>
		/// Rotates the object around an axis.
		/// </summary>
		/// <param name="center">Center of rotation.</param>
		/// <param name="axis">The rotation axis (normalized).</param>
		/// <param name="angle">The angle in radians.</param>
		/// <param name="createUndoEntry"></param>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);

			ValidateRoofCrease();
		}

		/// <summary>
		/// Mirrors the object at a plane.
		/// </summary>
		/// <param name="center">The center of the mirror (=plane).</param>
		/// <param name="axis">The axis of the mirror (=plane), normalized</param>
		/// <param name="createUndoEntry">Specifies wether an undo entry must be created</param>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			base.Mirror(center, axis, createUndoEntry);

			ValidateRoofCrease();
		}

		/// <summary>
		/// Mirrors the object at a plane.
		/// </summary>
		/// <param name="plane">The mirroring plane</param>
		/// <param name="createUndoEntry">Specifies wether an undo entry must be created</param>
		public override void Mirror(Plane plane, bool createUndoEntry)
		{
			base.Mirror(plane, createUndoEntry);

			ValidateRoofCrease();
		}

		/// <summary>
		/// Transforms the object by a matrix.
		/// </summary>
		/// <param name="matrix">The Matrix4</param>
		/// <param name="createUndoEntry">Specifies whether an undo entry must be created</param>
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);

			ValidateRoofCrease();
		}

		/// <summary>
		/// Creates a copy of the object and assigns a new Guid to the 3d repesentation.
		/// </summary>
		/// <returns>A clone of this object with a new object id.</returns>
		public override object Clone()
		{
			BaseSolarPanel clone = new BaseSolarPanel(this);

			// replace the original object id with a new one
			clone.objectGuid = Guid.NewGuid();

			// If the visualization object is filled with data, then the Guid
			// have to be changed too.
			if (clone.visualizationObject != null)
			{
				clone.visualizationObject.GUID = clone.objectGuid;
			}

			return clone;
		}

		/// <summary>
		/// Creates a copy of the this object.
		/// </summary>
		/// <returns>A clone of this object.</returns>
		public override object CloneUndo()
		{
			// An undo copy keeps the old id so it can stand in for this same object on restore.
			return new BaseSolarPanel(this);
		}

		/// <summary>
		/// Gets a name which can be used in user interface outputs as a representing
		/// name of the specific BaseObject. This name should be localized and different
		/// from the System.Type.Name of the type itself.
		/// </summary>
		/// <param name="nameCase">The case type of the name.</param>
		/// <returns>The localized type name.</returns>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.SingularNominative:
					return ResourceHelper.GetString("strSolarPanelSingular");

				case TypeNameCase.PluralNominative:
					return ResourceHelper.GetString("strSolarPanelPlural");

				case TypeNameCase.SingularGenitive:
					return ResourceHelper.GetString("strSolarPanelGenitive");

				default:
					return base.GetTypeName(nameCase);
			}
		}

		/// <summary>
		/// Adds the needed BasePropertiesDialog-children of the
		/// assigned BasePropertiesDialogPage into the property browser.
		/// This method is used to let objects define their default
		/// property pages. The argument also contains information of the
		/// SelectedObjects-list which defines the objects which use the page.
		/// </summary>
		/// <param name="args">A CyDialogPageArgs that contains the argument data for the page events.</param>
		/// <returns>The added page dialogs.</returns>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null)
				return null;

			IList addedPageDialogs = AddDialogPages(args);

			// Preview changes are applied only on Apply, which matches the ByUser path that
			// rebuilds without reloading.
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.OnApply;

			return addedPageDialogs;
		}

		/// <summary>
		/// Creates a complete visualization object from all necessary properties
		/// and all chunks from the saved ObjectFile.
		/// This manually creation of the visu object is necessary to detect
		/// whether the value has been changed and has to be updated, or if
		/// the value must not be! Since there isn't any "IsDirty"-flag
		/// on the visu object, this flag would allow the mutation function to
		/// determine which part of the visu object has to be updated.
		/// </summary>
		/// <returns>Just a non exact clone of the proper visualization object that should preview the final result.</returns>
		public override ISceneNode CreateVisualizationObject()
		{
			UpdateSolarPanel(true, true, false);
			return GetVisualizationObject();
		}

		/// <summary>
		/// Gets the visualization object to operate with.
		/// </summary>
		/// <returns>The visualization object.</returns>
		public override ISceneNode GetVisualizationObject()
		{
			return visualizationObject;
		}

		/// <summary>
		/// Builds a new polyhedron from the object's geometry and makes it available
		/// in the object's 'solidGeometry' property.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			base.ConstructSolidGeometry();

			// The base rebuild does not place the loaded model; its scale, tilt and depth offset
			// are applied afterwards.
			SetPanelVisuTransformation();
		}

		/// <summary>
		/// Width.
		/// </summary>
		public override double Width
		{
			get { return SolarPanelProps.Width; }
			set { SolarPanelProps.Width = value; }
		}

		/// <summary>
		/// Height.
		/// </summary>
		public override double Height
		{
			get { return SolarPanelProps.Height; }
			set { SolarPanelProps.Height = value; }
		}

		/// <summary>
		/// Depth.
		/// </summary>
		public override double Depth
		{
			get { return SolarPanelProps.Depth; }
			set { SolarPanelProps.Depth = value; }
		}

		/// <summary>
		/// This method is the counterpart to BaseTreeObject.Update. It is called
		/// by the parent after the object has been TestCloned or inserted into
		/// the parent. The geometry should be recreated and simplified objects
		/// (like a cross of planes for doors and windows) beeing converted to
		/// real geometry.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			// Skips a second rebuild once reconstruction has already run.
			if (reconstructedSolidGeometry)
			{
				return;
			}

			OnParentChanged();

			// Reloads the file but keeps the current materials, and leaves solid geometry to the
			// base call that follows.
			UpdateSolarPanel(true, false, true);

			base.OnReconstructSolidGeometry();
		}

		/// <summary>
		/// Validates and updates the visual representation when the object becomes a child or the parent changed.
		/// </summary>
		public override void OnParentChanged()
		{
			base.OnParentChanged();

			if (autoValidateRoofCrease)
			{
				ValidateRoofCrease();
			}
		}

		/// <summary>
		/// Tries to find a roof a dormer (roof merger) as the new parent. The found new parent should try to become the old one's new parent.
		/// </summary>
		/// <returns>True if a valid new parent could be found elsewhere, otherwise false.</returns>
		protected override bool ValidateParent()
		{
			// Searches only roofs and dormers on the panel's own foil at the panel's origin.
			IAECElement currentParent = Parent;
			Vector3 translate = transformation.ExtractTranslate();

			AECRoofElement newParent = null;
			ObjectDetectionArgs args = new ObjectDetectionArgs();
			args.IncludeTypes.Add(typeof(BaseRoof));
			args.IncludeTypes.Add(typeof(BaseDormer));
			args.ActiveFoil = objectFoil;

			IViewMapGeo viewMap2d = Application.ActiveViewMap as IViewMapGeo;
			if (viewMap2d != null)
			{
				// Without an active 2D view map no new parent can be found and the current one is
				// kept.
				newParent = viewMap2d.ObjectUnderCursor(translate, args) as AECRoofElement;
			}

			// Moving to a different roof element hands the panel to it; staying on the same parent
			// reports false.
			if (currentParent != newParent &&
				newParent != null)
			{
				newParent.AddChildElement(this, false);

				return true;
			}

			return false;
		}

		/// <summary>
		/// Called right after transformation has been called.
		/// </summary>
		public override void TransformedTree()
		{
			// Selection and foil are captured first because removing the tree from the document
			// drops both.
			bool wasSelected = IsSelected;
			BFoil foil = Foil;

			Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

			#region Update tree

			// Get the update data. This will typicaly store all of the parameters
			// that are needed to call the 'Update' after cloning the tree.
			object data = Tree.GetUpdateData(TreeMutationReason.Transformed);

			// Now rebuild the tree.
			Tree.RebuildTree(data);

			#endregion

			// The rebuilt tree goes back onto the same foil it was removed from.
			Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil);

			// Always reset selected
			if (wasSelected)
			{
				IsSelected = true;
			}
		}

		/// <summary>
		/// This method is always called at last before initiating a tree mutation
		/// such as creation, deletion, cloning, etc. It is used to inform some
		/// children about actions expected from the mutation. For example, the
		/// object informs its children that it wants to be regenerated and that
		/// they should not expect their parent item to exist any longer.
		/// The method can also be used to initiate additional delegates that are
		/// considered as being part of the tree.
		/// </summary>
		/// <param name="reason">The mutation reason for the tree.</param>
		public override void InitDelegates(TreeMutationReason reason)
		{
			// Only a panel under a roof element hands undo, update and rebuild to its parent;
			// otherwise the default behaviour applies.
			var roof = Parent as AECRoofElement;

			if (roof == null)
			{
				// use default implementation
				base.InitDelegates(reason);
				return;
			}

			// A plain transform keeps the default delegates so the roof is not updated for it.
			if (reason == TreeMutationReason.Transformed)
			{
				// Update should not be called
				// => just call the basic implementation
				base.InitDelegates(reason);
				return;
			}

			// If the tree is changed, then UpdateUndo needs to be called OnMutateTreeEnd (in other
			// words: just before the mutation will be finished).
			// This means an undo entry will be created after the mutation has been done. But as this
			// parent implements the IUpdateParent interface, we can be quite sure that the children
			// will call 'ModifyingTree' before any mutation, which restores the Update-Snapshots of
			// this parent with all the children!
			Tree.SetUndoEntryDelegate = this;

			Tree.SetUpdateDelegates = roof;

			// NOTE: In this special case the tree may call 'Rebuild' but this function does not rebuild
			// the tree or throws any other exception indicating a runtime-bug! It simply sets the
			// Rebuild-Data on all needed children! When the mutation is finished and we have added
			// all children to the document, then the parent calls 'OnRebuiltTree' (through IUpdateParent)
			// which then recreates the whole tree!
			Tree.SetRebuildDelegates = roof;

			Tree.SetTransformedTreeDelegate = this;
			Tree.SetGetUpdateDataDelegate = this;
		}

		/// <summary>
		/// Determines whether to call OnIntersect* methods for this object
		/// by the AEC specific intersection manager instead of the base
		/// document's behaviours.
		/// </summary>
		/// <returns>True if the AEC specific intersection manager should handle
		/// this object, false if the base document's behaviour should handle
		/// this objects.</returns>
		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		#endregion

		#region Is-methods

		/// <summary>
		/// Updates the solar panel by using the properties.
		/// </summary>
		/// <param name="reloadObjectFile">true if the geometrical representation must be recreated by using the 3d-file, otherwise false.</param>
		/// <param name="constructSolidGeometry">true if the solid geometry must get recreated based on the current geometrical representation, otherwise false.</param>
		/// <param name="onReconstructSolidGeometry">true if the object is constructing its solid geometry as a result of onReconstructSolidGeometry.</param>
		public void UpdateSolarPanel(bool reloadObjectFile, bool constructSolidGeometry, bool onReconstructSolidGeometry)
		{
			// Without solar panel properties nothing is updated, not even the transformation.
			BaseSolarPanelProperties solarPanelProps = SolarPanelProps;
			if (solarPanelProps == null)
			{
				return;
			}

			string objFileName = null;
			if (reloadObjectFile)
			{
				objFileName = solarPanelProps.ObjectFile;
				// A missing or unreadable file name turns the reload off, keeping the present
				// model rather than failing.
				if (string.IsNullOrEmpty(objFileName) ||
					System.IO.File.Exists(objFileName) == false)
				{
					reloadObjectFile = false;
				}
			}

			if (reloadObjectFile)
			{
				bool keepVisualizationMaterials = true;
				// Materials the user edited survive a reload from the same file (compared without
				// case); a different file replaces them with the file's own.
				if (string.IsNullOrEmpty(latestObjectFile) ||
					string.Compare(latestObjectFile, objFileName, true) != 0)
				{
					keepVisualizationMaterials = false;
				}
				// During reconstruction the materials are always kept, even if the file name
				// changed.
				if (onReconstructSolidGeometry == true)
				{
					keepVisualizationMaterials = true;
				}

				if (visualizationObject != null)
				{
					DisposeVisualizationObject(!keepVisualizationMaterials);
				}
				// The old node is disposed first, releasing its materials only when they will not
				// be reused.
				visualizationObject = SceneManager.LoadSceneNode(objFileName);

				// It is possible that the files structure could change without
				// changing the origin or corrent foil, so we need to hard center the
				// visu object now, otherwise we will mess up the selection.
				visualizationObject.HardCenterObject();

				// Make sure the GUID of our children is the same as ours, if not the
				// insertion won't work. If the visualization object is NULL, the
				// GetVisualizationObject() will create our child and will handle the
				// GUID setting for us.
				visualizationObject.GUID = ObjectGuid;

				// Deactivate the dispose-Method of every clone of the original
				visualizationObject.Selectable = true;
				visualizationObject.LockDispose = true;

				latestObjectFile = objFileName;

				// Contour and 2D symbol are read from chunks in the freshly loaded file; the
				// symbol stays as it was if the file has none.
				panelContour = ReadRoofPanelChunkFromSceneNode(visualizationObject);
				PersistentSymbol persistentSymbol = SymbolLoader.ReadSymbolChunkFromSceneNode(visualizationObject);
				if (persistentSymbol != null)
				{
					panelSymbol = persistentSymbol.V2DObjects;
				}

				// The centered model's extents become the unscaled size that later scaling divides
				// by.
				objectSize = visualizationObject.GetWorldExtends();
				if (keepVisualizationMaterials == false)
				{
					ClearVisualizationMaterials();
					visualizationObject.ExtractMaterials(visualizationMaterials);
				}
				else
				{
					// Kept materials are put back onto the new node, which has just been loaded
					// with the file's own.
					visualizationObject.ReassignMaterials(visualizationMaterials);
				}

				solarPanelProps.UpdateObjectFileInfoFromSceneNode(visualizationObject);
			}

			if (constructSolidGeometry)
			{
				ConstructSolidGeometry();
			}
			else
			{
				// Without a solid geometry rebuild the model still needs its transformation
				// reapplied.
				SetPanelVisuTransformation();
			}
		}

		/// <summary>
		/// Set the transformation to the visu object with scale for pixel and depth offset
		/// </summary>
		private void SetPanelVisuTransformation()
		{
			if (visualizationObject == null)
				return;

			// The model is scaled so its extents equal the set size, tilted to the roof normal and
			// placed in the panel's frame; for example a model 2 m wide set to 1 m wide is scaled
			// by 0.5 in x.
			BaseRoofPanelProperties solarPanelProps = RoofPanelProps;
			// Without a known model size no scaling is possible and the plain panel transformation
			// is used.
			if (solarPanelProps != null && objectSize != null)
			{
				// Handle scale
				Matrix4 scaleTransformation = Matrix4.Scaling(solarPanelProps.Width / objectSize.x,
					solarPanelProps.Height / objectSize.y, solarPanelProps.Depth / objectSize.z);

				// We have to rotate the solar panel if its normal has an rotated angle
				Matrix4 rotate = Matrix4.RotationX(RefNormalRotationXY);
				// Order matters: scale in model space, then tilt about X, then apply the panel's
				// transformation.
				scaleTransformation.PostConcat(rotate);
				scaleTransformation.PostConcat(transformation.Matrix);

				// Handle offset
				double depthOffset = 0.5 * Depth;
				if (solarPanelProps.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.UnderCladding)
				{
					depthOffset += this.parentDepthOffset;
				}
				depthOffset += solarPanelProps.DepthOffset;

				// The offset runs against the reference normal; for example depth 0.04 and offset
				// 0.01 on cladding give a shift of 0.03 along -refNormal.
				Vector3 offset = refNormal * -(depthOffset);
				scaleTransformation.PostTranslate(offset);

				// Apply the transformation to the visu object
				visualizationObject.TransformControl.SetTransform(scaleTransformation);
			}
			else
			{
				visualizationObject.TransformControl.SetTransform(transformation);
			}
		}

		/// <summary>
		/// The automatic validation of roof crease.
		/// </summary>
		private void ValidateRoofCrease()
		{
			// Only the position is kept; rotation is rebuilt from the crease normal.
			Vector3 nowTranslate = transformation.ExtractTranslate();

			AECRoofElement roof = Parent as AECRoofElement;
			if (roof != null)
			{
				Vector3 newPos = new Vector3(nowTranslate);

				// Try to find the crease at new position and adjust that crease.
				RoofCrease newRoofCrease = roof.GetRoofCreaseAtPos(newPos);
				// With no crease at this position the panel keeps its current alignment.
				if (newRoofCrease == null)
				{
					return;
				}

				// The crease normal is inverted before being compared with and copied into the
				// reference normal.
				Vector3 newCreaseNormal = newRoofCrease.GetCreaseNormal().Inverted();

				// Realignment happens when either the crease or its normal changed, even if the
				// crease object itself is the same.
				bool needRedraw = !newRoofCrease.Equals(parentRoofCrease) || !newCreaseNormal.NearEqual(refNormal);
				if (newRoofCrease != parentRoofCrease)
				{
					SetParentRoofCrease(newRoofCrease);
				}

				if (needRedraw)
				{
					// Update new reference normal and transformation.
					refNormal.CopyValuesFrom(newCreaseNormal);
					// The transformation is rebuilt from scratch so no earlier tilt remains; the
					// position is restored last.
					transformation.Reset();
					transformation.RotateZ(RefNormalRotationZ);
					transformation.Move(newPos);

					UpdateSolarPanel(false, true, false);
				}
				// Adjust position here in case that the value being displayed
				// in PropertyGrid is different from its actual position.
				else if (!nowTranslate.NearEqual(newPos))
				{
					// newPos is copied from nowTranslate just above, so this correction only runs
					// if the two differ.
					Vector3 diff = newPos - nowTranslate;

					if (openingSolid != null)
					{
						openingSolid.Translate(diff);
					}

					if (visualizationObject != null)
					{
						visualizationObject.TransformControl.MoveBy(diff);
					}

					transformation.Move(diff);
				}
			}
		}

		#endregion
	}
}
