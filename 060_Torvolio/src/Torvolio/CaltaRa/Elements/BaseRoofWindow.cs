/*
 * Models a roof window: an opening element that sits on a roof or dormer, tracks the roof crease
 * beneath its insertion point, and draws itself from a 3D object file. Every move, rotate, mirror
 * or transform, and every parent change while auto-validation is on, ends in MoveParentRoofCrease.
 * That method snaps the insertion point and reference normal to the crease and then calls
 * UpdateRoofWindow. UpdateRoofWindow adjusts the height, optionally reloads the scene node and its
 * materials, and finally either rebuilds the solid or only re-places the node. The members these
 * steps share are parentRoofCrease, transformation, refNormal, visualizationObject, objectSize and
 * elementContour.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Text;

using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Tools;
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
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;

using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CaltaRa.Elements.Roof;

namespace Torvolio.CaltaRa.Elements
{
	// BaseRoofWindow
	[Serializable()]
	public class BaseRoofWindow : BaseOpeningObject, IRoofElement
	{
		//##################################################################################################
		// Private fields
		//##################################################################################################

		private RoofCrease parentRoofCrease;
		/// <summary>
		/// When true, OnParentChanged re-snaps the window to the crease under its insertion point.
		/// The public setter lets callers switch that off.
		/// </summary>
		private bool autoValidateRoofCrease = true;


		//##################################################################################################
		// Constructors
		//##################################################################################################

		public BaseRoofWindow(Document doc, AECElement insertionParent, Transform3D transformation, Vector3 referenceNormal, IList propsList, bool previewObject)
			: base(doc, (BaseOpeningElementContour)null, transformation, referenceNormal)
		{
			// Only properties whose BaseObjectType is exactly this class and whose subtype is 0
			// are kept. Entries for derived window types or other subtypes are skipped.
			Type objType = typeof(BaseRoofWindow);

			foreach (object props in propsList)
			{
				BaseProperties baseProps = props as BaseProperties;
				if (baseProps == null || baseProps.BaseObjectType != objType || baseProps.BaseObjectSubType != 0)
					continue;

				// Preview objects share the caller's property instances. Real objects get clones,
				// so later edits leave the source list unchanged.
				if (previewObject)
					objectProps.Add(baseProps);
				else
					objectProps.Add((BaseProperties)baseProps.Clone());
			}

			// The insertion parent is set only for the first crease search and geometry build,
			// then cleared, so the constructor leaves no insertion parent behind.
			SetInsertionParent(insertionParent);
			OnParentChanged();
			UpdateRoofWindow(true, true, false);
			SetInsertionParent(null);
		}

		public BaseRoofWindow(BaseRoofWindow source)
			: base(source)
		{
			if (source.visualizationObject != null)
			{
				// The copy gets its own scene node, tagged with this object's GUID. Its materials
				// are then re-extracted from that node, so the material list belongs to the copy
				// and not to the source.
				this.visualizationObject = source.visualizationObject.Clone(true, false);
				this.visualizationObject.GUID = this.ObjectGuid;
				this.visualizationObject.Selectable = true;
				this.visualizationObject.LockDispose = true;
			}
			else
				this.visualizationObject = null;

			this.ClearVisualizationMaterials();
			if (this.visualizationObject != null)
				this.visualizationObject.ExtractMaterials(this.visualizationMaterials);

			// The crease reference is shared with the source, not duplicated.
			this.parentRoofCrease = source.parentRoofCrease;
		}

		protected BaseRoofWindow(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{ }


		//##################################################################################################
		// Public properties
		//##################################################################################################

		// ParentRoofCrease
		public RoofCrease ParentRoofCrease
		{
			get { return this.parentRoofCrease; }
		}

		// RoofWindowProps
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Property)]
		public BaseRoofWindowProperties RoofWindowProps
		{
			// Looks up the entry by type in objectProps and yields null when none matches. Width,
			// Height and Level dereference it directly, so they need this entry to exist.
			get { return objectProps.GetTypedObject(typeof(BaseRoofWindowProperties)) as BaseRoofWindowProperties; }
		}

		// RepresentationProps
		public override OpeningRepresentationProperties RepresentationProps
		{
			// Resolves the same RoofWindowRepresentationProperties entry as
			// RoofWindowRepresentationProps, exposed through the base representation type.
			get { return objectProps.GetTypedObject(typeof(RoofWindowRepresentationProperties)) as OpeningRepresentationProperties; }
		}

		// RoofWindowRepresentationProps
		[AssignableProperty(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.Page)]
		public RoofWindowRepresentationProperties RoofWindowRepresentationProps
		{
			get { return objectProps.GetTypedObject(typeof(RoofWindowRepresentationProperties)) as RoofWindowRepresentationProperties; }
		}

		// AutoValidateRoofCrease
		public bool AutoValidateRoofCrease
		{
			get { return autoValidateRoofCrease; }
			set { autoValidateRoofCrease = value; }
		}


		//##################################################################################################
		// Protected methods
		//##################################################################################################

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			// With no dialog arguments, this does the same full update as a value change.
			if (eventArgs == null || eventArgs.EventArgs == null)
			{
				this.UpdateRoofWindow(true, true, false);
				return;
			}

			// ValueModified reloads the object file and rebuilds. DataModified rebuilds without
			// reloading. Any other reason does nothing beyond the base handling.
			switch (eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.ValueModified:
					this.UpdateRoofWindow(true, true, false);
					break;

				case DialogChangeReason.DataModified:
					this.UpdateRoofWindow(false, true, false);
					break;
			}
		}


		//##################################################################################################
		// Public methods
		//##################################################################################################

		#region Edit and Mutation

		// IsMutableBy
		public override bool IsMutableBy(Modifications modification)
		{
			// Mirror, scale and transform are refused, even combined with other flags. For
			// example, a move-only modification returns true.
			Modifications flags = Modifications.Mirror | Modifications.Scale | Modifications.Transform;
			if (FlagSet.AnyFlagsSet(modification, flags))
				return false;

			return true;
		}
	
		// GetMutationConstraint
		public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
		{
			// Once the window is attached to both a parent and a crease, tools are constrained by
			// RoofElementToolConstraint rather than the base constraint.
			if (this.Parent != null && this.parentRoofCrease != null)
				return new RoofElementToolConstraint(tool, this);

			return base.GetMutationConstraint(tool, modification);
		}

		// GetMutationCursor
		public override Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
		{
			return new CursorBaseObject(tool, this, refPoint);
		}

		// InitializeUpdateUndo
		protected override void InitializeUpdateUndo()
		{
			if (this.objectDocument != null && this.objectDocument.DocUndoManager != null)
			{
				// The undo entry is opened under this type's singular name and records the root of
				// the element hierarchy rather than the window alone.
				AECElement root = GetRoot();

				this.objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.Modified, GetTypeName(TypeNameCase.Singular));
				this.objectDocument.DocUndoManager.AddElement(root);
			}
		}

		// Move
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// Each transform override runs the base operation first, then re-snaps to the crease
			// found at the new insertion point.
			base.Move(translation, createUndoEntry);
			MoveParentRoofCrease();
		}

		// Rotate
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
		{
			base.Rotate(center, axis, angle, createUndoEntry);
			MoveParentRoofCrease();
		}

		// Mirror
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
		{
			base.Mirror(center, axis, createUndoEntry);
			MoveParentRoofCrease();
		}

		// Mirror
		public override void Mirror(Plane plane, bool createUndoEntry)
		{
			base.Mirror(plane, createUndoEntry);
			MoveParentRoofCrease();
		}

		// Transform
		public override void Transform(Matrix4 matrix, bool createUndoEntry)
		{
			base.Transform(matrix, createUndoEntry);
			MoveParentRoofCrease();
		}

		// Clone
		public override object Clone()
		{
			BaseRoofWindow roofWindow = new BaseRoofWindow(this);

			// A clone gets a fresh GUID, and its scene node is retagged to match. CloneUndo keeps
			// the original GUID.
			roofWindow.objectGuid = Guid.NewGuid();
			if (roofWindow.visualizationObject != null)
				roofWindow.visualizationObject.GUID = roofWindow.objectGuid;

			return roofWindow;
		}

		// CloneUndo
		public override object CloneUndo()
		{
			return new BaseRoofWindow(this);
		}

		#endregion


		#region Global Attributes

		// GetTypeName
		public override String GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
					return ResourceHelper.GetString("strRoofWindowSingular");
				case TypeNameCase.Plural:
					return ResourceHelper.GetString("strRoofWindowPlural");
				case TypeNameCase.Genitive:
					return ResourceHelper.GetString("strRoofWindowGenitive");
				default:
					return base.GetTypeName(nameCase);
			}
		}

		#endregion


		#region Page dialog

		// PreparePageDialog
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args == null)
				return null;

			IList objects = this.AddDialogPages(args);
			// Dialog previews are handled with construct-and-transform event handling.
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.ConstructAndTransform;

			return objects;
		}

		#endregion


		#region Geometry

		// OrigFillProps
		public override System.Collections.Generic.List<HatchFillProperties> OrigFillProps
		{
			// Builds a new single-element list on each read. RepresentationProps must be non-null.
			get { return new System.Collections.Generic.List<HatchFillProperties>() { this.RepresentationProps.TopViewFillProps }; }
		}

		// OrigLineProps
		public override LineProperties OrigLineProps
		{
			get { return this.RepresentationProps.TopViewLineProps; }
		}

		// CreateVisualizationObject
		public override ISceneNode CreateVisualizationObject()
		{
			// Forces a full reload and rebuild before returning the node, so the returned node
			// matches the current properties.
			UpdateRoofWindow(true, true, false);
			return this.GetVisualizationObject();
		}

		// GetVisualizationObject
		public override ISceneNode GetVisualizationObject()
		{
			return visualizationObject;
		}

		// ConstructSolidGeometry
		public override void ConstructSolidGeometry()
		{
			// After the base builds the solid, the scene node transform is recomputed to match it.
			base.ConstructSolidGeometry();
			UpdateSceneNode();
		}

		// Width
		public override double Width
		{
			get { return RoofWindowProps.Width; }
			set { RoofWindowProps.Width = value; }
		}

		// Height
		public override double Height
		{
			get { return RoofWindowProps.Height; }
			set { RoofWindowProps.Height = value; }
		}

		#endregion


		#region Openings

		// OpeningProps
		[AssignableProperty(typeof(ResourceHelper), "strOpeningProps", AssignablePropertyType.Property)]
		public override BaseOpeningProperties OpeningProps
		{
			get { return base.OpeningProps; }
		}

		// OpeningObjectProps
		public override OpeningObjectProperties OpeningObjectProps
		{
			// Resolves to the same BaseRoofWindowProperties entry as RoofWindowProps, so edits
			// made through either view share one object.
			get { return objectProps.GetTypedObject(typeof(BaseRoofWindowProperties)) as OpeningObjectProperties; }
		}

		#endregion


		#region 2D Representation

		// Insert2DRep
		public override void Insert2DRep(ViewMan2D viewMan)
		{
			OpeningRepresentationProperties representationProps = this.RepresentationProps;

			// In top view, the filling is inserted first, then an unfilled, selectable outline
			// placed by the element's matrix. In section, the scene node mesh is cut with the
			// section lines. Other view managers get nothing.
			if (viewMan is ViewManTopView)
			{
				Poly3 topViewPoly = GetTopViewPoly();

				this.InsertOpeningFilling2DRep(viewMan, representationProps, topViewPoly);

				V2DPolygon v2dPoly = new V2DPolygon(
					new Poly2(topViewPoly, AxisType.Z),
					HatchFillProperties.Empty, 
					representationProps.TopViewLineProps, 
					V2DObjectBehaviorFlags.Printable | V2DObjectBehaviorFlags.ComputeClosestPoint | V2DObjectBehaviorFlags.Selectable);

				v2dPoly.Transform(this.transformation.Matrix);
				viewMan.InsertV2DObject(this, v2dPoly);
			}
			else if (viewMan is ViewManSection)
			{
				((ViewManSection)viewMan).InsertMeshObject(this, GetVisualizationObject(), representationProps.SectionLineProps,
					HatchFillProperties.Empty, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.ComputeClosestPoint);
			}
		}

		// GetTopViewPoly
		public override Poly3 GetTopViewPoly()
		{
			// Without a contour read from the object file, the base top-view polygon is used.
			if (elementContour == null)
				return base.GetTopViewPoly();

			// The contour is cloned so that scaling to the current width and height leaves the
			// stored elementContour untouched.
			BaseOpeningElementContour contour = (BaseOpeningElementContour)elementContour.Clone();
			contour.ScaleTo(this.Width, this.Height);

			Poly2 poly = contour.GetPolygon();
			poly.Winding = WindingRule.Invalid;

			// The in-plane rotation is applied to the 2D polygon before it is raised into the XZ
			// plane. The tilt about X then uses RefNormalRotationXY, the same angle
			// UpdateSceneNode uses for the 3D node.
			if (!Util.NearZero(refNormalRotation))
				poly.Rotate(refNormalRotation);

			Poly3 poly3 = poly.Raise(AxisType.Y, Plane.planeXZ);
			poly3.Rotate(Vector3.zeroVector, Vector3.unitX, RefNormalRotationXY);

			return poly3;
		}

		#endregion


		#region AutoLayout

		// OnReconstructSolidGeometry
		public override void OnReconstructSolidGeometry()
		{
			// A repeated call in the same pass returns at once. Otherwise the window re-snaps to
			// its crease and reloads in reconstruct mode without building the solid, leaving the
			// rebuild to the base call that follows.
			if (this.reconstructedSolidGeometry)
				return;

			OnParentChanged();
			UpdateRoofWindow(true, false, true);

			base.OnReconstructSolidGeometry();
		}

		// OnParentChanged
		public override void OnParentChanged()
		{
			base.OnParentChanged();
			// The base handling runs first, so the crease search sees the new parent.
			if (this.autoValidateRoofCrease)
				MoveParentRoofCrease();
		}

		#endregion


		#region Add element

		// ValidateParent
		protected override bool ValidateParent()
		{
			IAECElement currentParent = this.Parent;

			// The element under the current insertion point is searched among roofs and dormers on
			// this element's foil in the active view.
			Vector3 insertPoint = this.transformation.ExtractTranslate();

			AECRoofElement newParent = null;

			ObjectDetectionArgs detectionArgs = new ObjectDetectionArgs();
			detectionArgs.IncludeTypes.Add(typeof(BaseRoof));
			detectionArgs.IncludeTypes.Add(typeof(BaseDormer));
			detectionArgs.ActiveFoil = this.objectFoil;

			IViewMapGeo view = Application.ActiveViewMap as IViewMapGeo;
			if (view != null)
			{
				newParent =
					view.ObjectUnderCursor(insertPoint, detectionArgs) as AECRoofElement;
			}

			// The window is re-parented only to a roof element that was actually found and differs
			// from the current parent. With no geometric view or no hit, it returns false.
			if (currentParent != newParent && newParent != null)
			{
				newParent.AddChildElement(this, false);
				return true;
			}

			return false;
		}
		#endregion


		#region Niche

		// GetNicheSolid
		public override Solid GetNicheSolid(bool inside, bool extrudeBoundingEdge, double additionalBoundingEdgeMovement)
		{
			// The opening solid is split at a plane normal to Y, at half the parent depth minus
			// the rabbet depth. For example, parentDepth 0.3 and RabbetDepth 0.05 give distance
			// 0.15 - 0.05 = 0.10. Without opening properties, the depth defaults to half the
			// parent depth, so the plane lies at 0.
			Solid solid = this.CreateOpeningSolid(true);
			if (solid == null || solid.IsEmpty)
				return null;

			double depth = 0.5 * this.parentDepth;
			BaseOpeningProperties openingProps = this.OpeningProps;
			if (openingProps != null)
				depth = openingProps.RabbetDepth;

			double distance = 0.5 * this.parentDepth - depth;

			Plane plane = new Plane(Vector3.unitY, new Vector3(0.0, distance, 0.0));
			Solid insideSolid = new Solid();
			Solid outsideSolid = new Solid();
			solid.Split(plane, insideSolid, outsideSolid, solid.GetMaterialID());
			// The unsplit solid is disposed right after the split. Only one of the two pieces is
			// returned, and the other is disposed below.
			solid.Dispose();

			// With inside set, the piece the split wrote into outsideSolid is returned; otherwise
			// the piece in insideSolid is returned.
			if (inside)
			{
				insideSolid.Dispose();
				return outsideSolid;
			}
			else
			{
				outsideSolid.Dispose();
				return insideSolid;
			}
		}
		#endregion


		#region NormalRotation

		// AddToggleOffsets
		public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
		{
			// Adds the four corners of a width-by-height rectangle centred on the origin in the XZ
			// plane. For width 1.2 and height 0.8: (-0.6,0,-0.4), (0.6,0,-0.4), (0.6,0,0.4),
			// (-0.6,0,0.4). A near-zero width or height adds nothing and returns false.
			double width = this.Width;
			double height = this.Height;

			if (Util.NearZero(width) || Util.NearZero(height))
				return false;

			toggleOffsets.Add(new Vector3(-0.5 * width, 0.0, -0.5 * height));
			toggleOffsets.Add(new Vector3( 0.5 * width, 0.0, -0.5 * height));
			toggleOffsets.Add(new Vector3( 0.5 * width, 0.0,  0.5 * height));
			toggleOffsets.Add(new Vector3(-0.5 * width, 0.0,  0.5 * height));

			return true;
		}

		// TransformToggleOffset
		public override void TransformToggleOffset(Vector3 toggleOffset)
		{
			// The offset is rotated in place by RefNormalRotationMatrix. A zero offset is left as
			// it is.
			if (toggleOffset.NearEqual(Vector3.zeroVector))
				return;

			toggleOffset.Transform(this.RefNormalRotationMatrix);
		}

		#endregion


		#region Tree

		// TransformedTree
		public override void TransformedTree()
		{
			// Selection state and foil are read before the tree leaves the document. The tree is
			// reinserted on the same foil, and selection is restored afterwards.
			bool selected = this.IsSelected;
			BFoil foil = this.Foil;

			Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

			object updateData = Tree.GetUpdateData(TreeMutationReason.Transformed);
			Tree.RebuildTree(updateData);

			Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil);

			if (selected)
				IsSelected = true;
		}

		// InitDelegates
		public override void InitDelegates(TreeMutationReason reason)
		{
			AECRoofElement parentRoofElement = this.Parent as AECRoofElement;
			// With no roof parent the base delegates are used.
			if (parentRoofElement == null)
			{
				base.InitDelegates(reason);
				return;
			}

			// Insertion uses the base delegates even under a roof parent.
			if (reason == TreeMutationReason.Inserted)
			{
				base.InitDelegates(reason);
				return;
			}

			// Under a roof parent, update and rebuild requests go to the parent roof element. Undo
			// entries, transformed-tree handling and update data stay with the window.
			Tree.SetUndoEntryDelegate = this;
			Tree.SetUpdateDelegates = parentRoofElement;
			Tree.SetRebuildDelegates = parentRoofElement;
			Tree.SetTransformedTreeDelegate = this;
			Tree.SetGetUpdateDataDelegate = this;
		}

		// IsHandledByAECManagerIntersection
		public override bool IsHandledByAECManagerIntersection()
		{
			return true;
		}

		#endregion


		//##################################################################################################
		// Public methods
		//##################################################################################################

		// Level
		public override double Level
		{
			// The element level is stored as the window's parapet height.
			get { return this.RoofWindowProps.ParapetHeight; }
			set { this.RoofWindowProps.ParapetHeight = value; }
		}

		// UpdateRoofWindow
		public void UpdateRoofWindow(bool reloadObjectFile, bool constructSolidGeometry, bool onReconstructSolidGeometry)
		{
			// Without roof window properties, nothing is updated, not even the scene node.
			BaseRoofWindowProperties roofWindowProps = this.RoofWindowProps;
			if (roofWindowProps == null)
				return;

			// On a foil, the properties compute the crease and the insertion height against the
			// working-plane z. If the point moved or the crease changed, a solid rebuild is forced
			// even when the caller did not request one.
			if (this.Foil != null)
			{
				Vector3 insertionPoint = this.transformation.ExtractTranslate();
				Vector3 newInsertionPoint = new Vector3(insertionPoint);

				RoofCrease newParentRoofCrease = roofWindowProps.UpdateHeightPosition(this.parentRoofCrease, ref newInsertionPoint, this.Foil.WorkingPlane.PlanePoint.z);
				if (newParentRoofCrease != null)
				{
					if (!insertionPoint.NearEqual(newInsertionPoint))
					{
						Vector3 offset = newInsertionPoint - insertionPoint;
						this.transformation.Move(offset);
						constructSolidGeometry = true;
					}

					if (this.parentRoofCrease != newParentRoofCrease)
					{
						constructSolidGeometry = true;
						this.SetParentRoofCrease(newParentRoofCrease);
					}
				}
			}

			String objectFile = null;
			// A reload happens only when the object file path is non-empty and the file exists on
			// disk. Otherwise the current node is kept.
			if (reloadObjectFile)
			{
				objectFile = roofWindowProps.ObjectFile;
				if (String.IsNullOrEmpty(objectFile) || !System.IO.File.Exists(objectFile))
					reloadObjectFile = false;
			}

			if (reloadObjectFile)
			{
				// Materials are carried over only when the same file is reloaded (compared
				// case-insensitively); a different file gets freshly extracted materials. A
				// reconstruct pass always carries them over, except in the file and count cases
				// checked below.
				bool reassign = true;
				if (String.IsNullOrEmpty(this.latestObjectFile) || String.Compare(this.latestObjectFile, objectFile, true) != 0)
					reassign = false;

				if (onReconstructSolidGeometry)
					reassign = true;
				
				if (visualizationObject != null)
					DisposeVisualizationObject(!reassign);

				visualizationObject = SceneManager.LoadSceneNode(objectFile);
				// The node is centred before its world extents are taken. objectSize is later the
				// divisor that scales the node to the property width and height.
				visualizationObject.HardCenterObject();

				visualizationObject.GUID = this.ObjectGuid;
				visualizationObject.Selectable = true;
				visualizationObject.LockDispose = true;

				this.latestObjectFile = objectFile;
				// The contour and symbol come from chunks in the loaded node. elementSymbol is
				// replaced only when a symbol chunk exists.
				this.elementContour = BaseOpening.ReadOpeningElementChunkFromSceneNode(this.visualizationObject);

				this.objectReverted = false;

				PersistentSymbol symbol = SymbolLoader.ReadSymbolChunkFromSceneNode(this.visualizationObject);
				if (symbol != null)
					elementSymbol = symbol.V2DObjects;

				this.objectSize = visualizationObject.GetWorldExtends();

				if (onReconstructSolidGeometry)
				{
					// During reconstruction, these three file names, each with its listed material
					// count, switch to fresh extraction instead of reassignment.
					if ((objectFile.EndsWith("DFEN30.cyg", StringComparison.OrdinalIgnoreCase) && this.visualizationMaterials.Count == 9) ||
						(objectFile.EndsWith("DFEN31.cyg", StringComparison.OrdinalIgnoreCase) && this.visualizationMaterials.Count == 18) ||
						(objectFile.EndsWith("DFEN45.cyg", StringComparison.OrdinalIgnoreCase) && this.visualizationMaterials.Count == 7) )
						reassign = false;
				}

				if (!reassign)
				{
					this.ClearVisualizationMaterials();
					visualizationObject.ExtractMaterials(this.visualizationMaterials);
				}
				else
					this.visualizationObject.ReassignMaterials(this.visualizationMaterials);
			}

			// ConstructSolidGeometry also refreshes the scene node, so the method returns here.
			// The node-only update below covers the case without a rebuild.
			if (constructSolidGeometry)
			{
				ConstructSolidGeometry();
				return;
			}

			UpdateSceneNode();
		}

		// CreateDefaultTopViewRepresentation
		public override V2DObjectList CreateDefaultTopViewRepresentation(Poly3 topViewPoly)
		{
			// Returns an empty list; Insert2DRep draws the top-view outline and filling itself.
			return new V2DObjectList();
		}

		// SetParentRoofCrease
		public void SetParentRoofCrease(RoofCrease roofCrease)
		{
			this.parentRoofCrease = roofCrease;	
		}

		// OnParentRebuilt
		public virtual void OnParentRebuilt()
		{
		}


		//##################################################################################################
		// Private methods
		//##################################################################################################

		// UpdateSceneNode
		private void UpdateSceneNode()
		{
			// With no scene node loaded, there is nothing to place.
			if (this.visualizationObject == null)
				return;

			BaseOpeningProperties openingProps = this.OpeningProps;
			BaseRoofWindowProperties roofWindowProps = this.RoofWindowProps;

			if (roofWindowProps != null && this.objectSize != null)
			{
				Matrix4 matrix = new Matrix4();

				// A pending face reversal is applied once, and the flag is cleared so later
				// updates do not flip the faces back.
				if (this.objectReverted)
				{
					this.visualizationObject.RevertFaces();
					this.objectReverted = false;
				}

				// Scales the model's X and Z extents to the property width and height and leaves Y
				// (depth) unchanged. For example, objectSize.x 1.0 and Width 1.2 give an X scale
				// of 1.2.
				matrix.PostScale(roofWindowProps.Width / this.objectSize.x, 1.0, roofWindowProps.Height / this.objectSize.z);

				Matrix4 tiltMatrix = Matrix4.RotationX(this.RefNormalRotationXY);
				matrix.PostConcat(tiltMatrix);

				matrix.PostConcat(this.transformation.Matrix);

				// The node is pushed back along refNormal. Example: parentDepth 0.3,
				// solidDeeperOutside 0.02, DepthCorrection 0.01, ElementThickness 0.06 and
				// RabbetDepth 0.05 give 0.15 + 0.02 - 0.01 - 0.03 - 0.05 = 0.08.
				double depth = 0.5 * this.parentDepth + this.solidDeeperOutside;
				if (this.elementContour != null)
					depth -= this.elementContour.DepthCorrection + 0.5 * this.elementContour.ElementThickness;
				if (openingProps != null)
					depth -= openingProps.RabbetDepth;

				Vector3 depthOffset = this.refNormal * -depth;
				matrix.PostTranslate(depthOffset);

				this.visualizationObject.TransformControl.SetTransform(matrix);
			}
			else
				this.visualizationObject.TransformControl.SetTransform(this.transformation);
		}

		// MoveParentRoofCrease
		void MoveParentRoofCrease()
		{
			Vector3 insertPoint = transformation.ExtractTranslate();

			// Only a roof parent is searched. If no crease lies under the insertion point, or the
			// height update yields none, the method returns and leaves the window unchanged.
			AECRoofElement parent = Parent as AECRoofElement;
			if (parent != null)
			{
				Vector3 newInsertPoint = new Vector3(insertPoint);

				RoofCrease newParentRoofCrease = parent.GetRoofCreaseAtPos(newInsertPoint);

				if (newParentRoofCrease == null)
					return;

				double heightPosition = 0.0;

				// The reference height comes from this window's foil, otherwise from the parent's
				// foil, otherwise 0.
				if (this.Foil != null)
					heightPosition = this.Foil.WorkingPlane.PlanePoint.z;
				else if (parent.Foil != null)
					heightPosition = parent.Foil.WorkingPlane.PlanePoint.z;

				// This may shift newInsertPoint to the height on the crease and may return a
				// different crease.
				newParentRoofCrease = this.RoofWindowProps.UpdateHeightPosition(newParentRoofCrease, ref newInsertPoint, heightPosition);
				if (newParentRoofCrease == null)
					return;

				// The window faces opposite to the crease normal.
				Vector3 newRefNormal = newParentRoofCrease.GetCreaseNormal().Inverted();

				// A rebuild is needed if the crease differs by Equals or the inverted normal
				// differs from refNormal. A move along the same crease with the same normal takes
				// the cheaper translate path.
				bool updateObject = !newParentRoofCrease.Equals(this.parentRoofCrease) || !newRefNormal.NearEqual(this.refNormal);

				if (newParentRoofCrease != this.parentRoofCrease)
					this.SetParentRoofCrease(newParentRoofCrease);

				// refNormal is updated in place first. The transformation is then rebuilt from
				// scratch: reset, rotate about Z by RefNormalRotationZ, move to the snapped point.
				// Finally the solid is rebuilt without reloading the file.
				if (updateObject)
				{
					refNormal.CopyValuesFrom(newRefNormal);

					this.transformation.Reset();
					this.transformation.RotateZ(this.RefNormalRotationZ);
					this.transformation.Move(newInsertPoint);

					UpdateRoofWindow(false, true, false);
				}
				else
				{
					// Without a crease or normal change, the existing solid, scene node and
					// transformation are all moved by the same delta, which keeps them aligned
					// without a rebuild.
					if (!insertPoint.NearEqual(newInsertPoint))
					{
						Vector3 delta = newInsertPoint - insertPoint;

						if (openingSolid != null)
							openingSolid.Translate(delta);

						if (this.visualizationObject != null)
							this.visualizationObject.TransformControl.MoveBy(delta);

						this.transformation.Move(delta);
					}
				}
			}
		}
	}
}
