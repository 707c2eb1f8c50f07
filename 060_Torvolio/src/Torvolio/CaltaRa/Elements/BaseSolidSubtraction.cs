/*
 * Maintains a document element that holds a CSG solid tree and supplies either a cutting plane (a
 * leaf CsgNodePlane root) or a computed solid for subtracting from other elements and objects. All
 * of its data lives in one SolidSubtractionProperties entry in objectProps, reached through
 * SolidProps or ValidSolidProps. ConstructSolidGeometry rebuilds the cached solids from that tree,
 * and GetVisualizationObject wraps the root's solid info in a scene group. Move, Rotate,
 * Transform, Reshape and Mirror edit either the plane itself or the root node's transformation,
 * and keep the inherited element matrix in step with it. UpdateDetectionArgs builds two filters
 * that IsObjectInScope uses to decide which targets this subtraction applies to.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CySolid;
using Torvolio.CySolid.Csg;
using Torvolio.CaltaRa.Elements.SolidConstruction;

namespace Torvolio.CaltaRa.Elements {

	/// <summary>
	/// Most members return early or yield null when no SolidSubtractionProperties is present. Many
	/// of them also branch on whether the tree root is a leaf, and on which CSG node type that leaf
	/// is.
	/// </summary>
	[Serializable()]
	public class BaseSolidSubtraction : AECElement, ICustomTaskProvider, IReshapeable, IMutatorObject, ISnapable {

		/// <summary>
		/// Filter for target elements, rebuilt by UpdateDetectionArgs. It stays null until that
		/// method first runs, and IsObjectInScope returns false while it is null.
		/// </summary>
		private ObjectDetectionArgs elementDetection;
		/// <summary>
		/// Filter for target objects. UpdateDetectionArgs always creates or resets it in the same
		/// call as elementDetection.
		/// </summary>
		private ObjectDetectionArgs objectDetection;
		/// <summary>
		/// Takes only the BaseProperties whose BaseObjectType is exactly this class. A preview
		/// object keeps the given instances, while a real element stores clones, so later edits do
		/// not reach the caller's list.
		/// </summary>
		public BaseSolidSubtraction(Document doc, IList propsList, bool previewObject) : base(doc) {
			Type that = typeof(BaseSolidSubtraction);
			foreach (Object o in propsList) {
				BaseProperties baseProps = o as BaseProperties;
				if (baseProps != null) {
					if (baseProps.BaseObjectType == that) {
						if (previewObject) {
							objectProps.Add(baseProps);
						} else {
							objectProps.Add(baseProps.Clone() as BaseProperties);
						}
					}
				}
			}
			// If no matching properties were found, SolidProps is null here and the material setup
			// is skipped.
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps != null) {
				// A preview instantiates fresh visual materials. A real element clones existing
				// ones or instantiates missing ones. Both paths then fill visualizationMaterials.
				if (previewObject) {
					solidProps.Materials.InstantiateVisuMaterials(true);
				} else {
					solidProps.Materials.CloneOrInstantiateVisuMaterials();
				}
				solidProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			}
		}

		/// <summary>
		/// Builds new subtraction properties from the construction's solid properties. It then
		/// throws away the copied materials in favour of defaults.
		/// </summary>
		public BaseSolidSubtraction(Document doc, BaseSolidConstruction sourceConstruction) : base(doc) {
			SolidSubtractionProperties subtractionProps = new SolidSubtractionProperties(sourceConstruction.SolidProps);
			objectProps.Add(subtractionProps);
			// Clearing comes before CreateDefaultMaterials so the defaults are the only materials.
			// Indices are then reset before visualizationMaterials is filled from them.
			subtractionProps.Materials.Clear();
			subtractionProps.CreateDefaultMaterials();
			subtractionProps.Materials.ResetVisuMaterialIndices();
			subtractionProps.Materials.UpdateVisuMaterials(visualizationMaterials);
		}

                /// <summary>
                /// Copy constructor used by Clone and CloneUndo; all copying is left to the base
                /// constructor.
                /// </summary>
                public BaseSolidSubtraction(BaseSolidSubtraction source) : base(source) {
                }

		/// <summary>
		/// Deserialization constructor; the base restores all state.
		/// </summary>
		protected BaseSolidSubtraction(SerializationInfo info, StreamingContext context) : base(info, context) {
		}

		/// <summary>
		/// Looks up the properties entry by type in objectProps, and yields null when none is
		/// stored.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.NotIgnorable)]
		public SolidSubtractionProperties SolidProps {
			get {
				return objectProps.GetTypedObject(typeof(SolidSubtractionProperties)) as SolidSubtractionProperties;
			}
		}

		/// <summary>
		/// Yields null unless the properties, the tree and its root all exist. This lets callers
		/// dereference SolidTree.Root with no further checks.
		/// </summary>
		private SolidSubtractionProperties ValidSolidProps {
			get {
				SolidSubtractionProperties solidProps = SolidProps;
				if (solidProps == null || solidProps.SolidTree == null || solidProps.SolidTree.Root == null) {
					return null;
				}
				return solidProps;
			}
		}

		/// <summary>
		/// Runs after dialog data is applied. It first rebuilds the detection filters. For a leaf
		/// root it also copies the root transformation into the element matrix, so the two agree
		/// before any geometry is rebuilt.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs) {
			base.OnAppliedData(eventArgs);
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null) {
				return;
			}
			UpdateDetectionArgs();
			if (solidProps.SolidTree.Root.IsLeaf) {
				transformation.Matrix.CopyValuesFrom(solidProps.SolidTree.Root.Transformation);
			}
			// Applying data with no dialog event is treated like a Properties change. Materials
			// are reset and refilled, the solid is rebuilt, the scene node is recreated, and the
			// bounds of any selected node are redrawn.
			if (eventArgs == null || eventArgs.EventArgs == null) {
				visualizationMaterials.Clear();
				solidProps.Materials.ResetVisuMaterialIndices();
				solidProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				ConstructSolidGeometry();
				visualizationObject = GetVisualizationObject();
				if (solidProps.SelectedNode != null) {
					ShowNodeBounds(solidProps.SelectedNode);
				}
				return;
			}
			// Material-only changes just refresh the scene node. Properties changes rebuild
			// everything. SolidTree changes only move the selection highlight. Any other reason
			// does nothing beyond the common steps above.
			switch (eventArgs.EventArgs.Reason) {
			case DialogChangeReason.Material:
			case DialogChangeReason.MaterialAssignment:
			case DialogChangeReason.ReplaceMaterial:
			case DialogChangeReason.MaterialChanged:
				UpdateVisualizationObject();
				break;
			case DialogChangeReason.Properties:
				visualizationMaterials.Clear();
				solidProps.Materials.ResetVisuMaterialIndices();
				solidProps.Materials.UpdateVisuMaterials(visualizationMaterials);
				ConstructSolidGeometry();
				visualizationObject = GetVisualizationObject();
				if (solidProps.SelectedNode != null) {
					ShowNodeBounds(solidProps.SelectedNode);
				}
				break;
			case DialogChangeReason.SolidTree:
				// If the event data is not a CsgTreeNode, the selection becomes null and no bounds
				// are drawn.
				solidProps.SelectedNode = eventArgs.EventArgs.Data as CsgTreeNode;
				if (visualizationObject == null) {
					visualizationObject = GetVisualizationObject();
				}
				if (visualizationObject != null) {
					// ShowNodeBounds only adds lines, so the previous highlight is removed here
					// first.
					visualizationObject.Lines3D.Clear();
				}
				if (solidProps.SelectedNode != null) {
					ShowNodeBounds(solidProps.SelectedNode);
				}
				break;
			}
		}

		/// <summary>
		/// Dispatches on the event description. A removed or deleted material frees the image
		/// cached on its visual material. Element moves and copies go to the properties' parent
		/// handler, and object moves and copies go to the child handler. Transform-like events
		/// rebuild the detection filters.
		/// </summary>
		public override void UpdateModified(BaseObjectEventArgs eventArgs) {
			base.UpdateModified(eventArgs);
			if ((eventArgs.Description == BaseObjectEventDescription.Remove) || (eventArgs.Description == BaseObjectEventDescription.Delete)) {
				BaseObjectEventDroppedMaterial droppedMaterial = eventArgs.Data as BaseObjectEventDroppedMaterial;
				if (droppedMaterial != null) {
					IMaterial removedVisuMaterial = SolidProps.Materials.FindVisuMaterial(droppedMaterial.materialGuid);
					if (removedVisuMaterial != null) {
						Image image = removedVisuMaterial.Tag as Image;
						if (image != null) {
							// Tag is cleared after Dispose, so the disposed image is not reached
							// through the material again.
							image.Dispose();
							removedVisuMaterial.Tag = null;
						}
					}
				}
			} else if ((eventArgs.Description == BaseObjectEventDescription.ElementMove) || (eventArgs.Description == BaseObjectEventDescription.ElementCopy)) {
				SolidSubtractionProperties subtractionProps = SolidProps;
				if (subtractionProps != null) {
					subtractionProps.OnParentUpdatedEventHandler(eventArgs);
				}
				UpdateDetectionArgs();
			} else if ((eventArgs.Description == BaseObjectEventDescription.ObjectMove) || (eventArgs.Description == BaseObjectEventDescription.ObjectCopy)) {
				SolidSubtractionProperties subtractionProps = SolidProps;
				if (subtractionProps != null) {
					subtractionProps.OnChildChangedEventHandler(eventArgs);
				}
			} else if ((eventArgs.Description == BaseObjectEventDescription.ModifyElementMove) || (eventArgs.Description == BaseObjectEventDescription.ModifyElementScale) || (eventArgs.Description == BaseObjectEventDescription.ElementPlace) || (eventArgs.Description == BaseObjectEventDescription.ElementRotate) || (eventArgs.Description == BaseObjectEventDescription.ElementReferenceChanged) || (eventArgs.Description == BaseObjectEventDescription.ElementTransform) || (eventArgs.Description == BaseObjectEventDescription.ElementTransformed)) {
				UpdateDetectionArgs();
				// Only when the element lies on a BFoilShell, and not for the interactive
				// ModifyElementMove or ModifyElementScale events, is the element passed back to
				// AECManager.ChangeElement.
				if ((this.Foil is BFoilShell) && (eventArgs.Description != BaseObjectEventDescription.ModifyElementMove) && (eventArgs.Description != BaseObjectEventDescription.ModifyElementScale)) {
					AECManager.ChangeElement(this, true, true, false);
				}
			}
		}

		/// <summary>
		/// Draws the solid's outline with the properties' line style and an empty hatch. Nothing is
		/// drawn when properties are missing.
		/// </summary>
		public override void Insert2DRep(ViewMan2D viewMan) {
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null) {
				return;
			}
			InsertSolid2DRep(viewMan, solidProps.LineProps, CyCore.Hatchures.HatchFillProperties.Empty);
		}

		/// <summary>
		/// A plane subtraction is shown in 2D as a segment of length SolidWidth. The segment is
		/// centred on the plane point plus the element translation and runs along normal × view
		/// normal. Example: normal (1,0,0), view normal (0,0,1), width 2, centre (5,0,0) gives
		/// direction (0,-1,0) and end points (5,-1,0) and (5,1,0).
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan) {
			Plane subtractionPlane = GetSubtractionPlane();
			if (subtractionPlane != null) {
				Vector3 center = subtractionPlane.GetPointInPlane();
				center.Translate(transformation.ExtractTranslate());
				double halfWidth = 0.5 * ((CsgNodeSolid) SolidProps.SolidTree.Root).SolidWidth;
				Vector3 widthDir = subtractionPlane.Normal.CrossProduct(viewMan.ViewPlane.Normal);
				Vector3 oppositeDir = widthDir.Inverted();
				Poly3 widthPoly = new Poly3(2, false);
				widthPoly.Points.Add(center + widthDir * halfWidth);
				widthPoly.Points.Add(center + oppositeDir * halfWidth);
				// Top views take the world points as they are; other views convert them into view
				// coordinates first.
				if (viewMan is ViewManTopView) {
					return new Poly2(widthPoly, Util.AxisType.XY);
				}
				return new Poly2(viewMan.WCtoViewManC(widthPoly), Util.AxisType.XY);
			}
			return base.GetPoly2D(viewMan);
		}

		/// <summary>
		/// In the plane case, the translation is stored in the plane equation as D =
		/// normal·(point+translation). Example: normal (0,0,1), D = 3 and a move of (0,0,2) give D
		/// = 5. The element matrix is then overwritten with the root transformation. Non-plane
		/// roots instead post-translate the root transformation.
		/// </summary>
		public override void Move(Vector3 translation, bool createUndoEntry) {
			base.Move(translation, createUndoEntry);
			Plane subtractionPlane = GetSubtractionPlane();
			if (subtractionPlane != null) {
				Vector3 subtractionCenter = subtractionPlane.GetPointInPlane();
				subtractionCenter.Translate(translation);
				subtractionPlane.D = subtractionPlane.Normal.DotProduct(subtractionCenter);
				transformation.Matrix.CopyValuesFrom(SolidProps.SolidTree.Root.Transformation);
			} else {
				SolidSubtractionProperties subtractionProps = ValidSolidProps;
				if (subtractionProps != null) {
					subtractionProps.SolidTree.Root.Transformation.PostTranslate(translation);
				}
			}
		}

		/// <summary>
		/// In the plane case, the plane point is first mapped by the element matrix (already
		/// rotated by base.Rotate). Only the normal's direction is rotated, about the origin, and
		/// it is renormalised. The root transformation is reset to the offset from the plane's own
		/// point to the projection of the mapped point, copied to the element matrix, and the solid
		/// is rebuilt.
		/// </summary>
		public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry) {
			base.Rotate(center, axis, angle, createUndoEntry);
			Plane subtractionPlane = GetSubtractionPlane();
			if (subtractionPlane != null) {
				Vector3 subtractionCenter = subtractionPlane.GetPointInPlane();
				subtractionCenter.Transform(transformation.Matrix);
				subtractionPlane.Normal.Rotate(Vector3.zeroVector, axis, angle);
				subtractionPlane.Normal.Normalize();
				CsgTreeNode root = SolidProps.SolidTree.Root;
				root.Transformation.InitIdentity();
				root.Transformation.PostTranslate(subtractionPlane.Project(subtractionCenter) - subtractionPlane.GetPointInPlane());
				transformation.Matrix.CopyValuesFrom(root.Transformation);
				ConstructSolidGeometry();
			} else {
				SolidSubtractionProperties subtractionProps = ValidSolidProps;
				if (subtractionProps != null) {
					// Non-plane roots post-concatenate a rotation about the given centre onto the
					// root transformation.
					Matrix4 mtxEIGENE = Matrix4.Rotation(center, axis, angle);
					subtractionProps.SolidTree.Root.Transformation.PostConcat(mtxEIGENE);
				}
			}
		}

		/// <summary>
		/// After the base transforms the element, the same matrix is post-concatenated onto the
		/// root transformation, whatever type the root is.
		/// </summary>
		public override void Transform(Matrix4 matrix, bool createUndoEntry) {
			base.Transform(matrix, createUndoEntry);
			SolidSubtractionProperties solidProps = ValidSolidProps;
			if (solidProps != null) {
				solidProps.SolidTree.Root.Transformation.PostConcat(matrix);
			}
		}

		/// <summary>
		/// Only a valid leaf root with both old and new geometry is reshaped. A Rect3 pair resizes
		/// a solid node, while a Poly3 pair replaces the sweep path or the profile. Any other
		/// pairing leaves the tree unchanged.
		/// </summary>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry) {
			base.Reshape(reshapeData, createUndoEntry);
			SolidSubtractionProperties subtractionProps = ValidSolidProps;
			if (subtractionProps == null) {
				return;
			}
			if (reshapeData == null || reshapeData.oldGeo == null || reshapeData.newGeo == null) {
				return;
			}
			if (!subtractionProps.SolidTree.Root.IsLeaf) {
				return;
			}
			Rect3 oldBox = reshapeData.oldGeo as Rect3;
			Rect3 newBox = reshapeData.newGeo as Rect3;
			CsgNodeSolid solidNode = subtractionProps.SolidTree.Root as CsgNodeSolid;
			if ((oldBox != null) && (newBox != null) && (solidNode != null)) {
				Vector3 oldCenter = oldBox.GetCenter();
				Vector3 newCenter = newBox.GetCenter();
				// The box Height maps to SolidDepth, matching GeometricData, which builds the box
				// from SolidWidth and SolidDepth. The size is set before Move shifts the node by
				// the change in box centre, e.g. from (0,0,0) to (1,2,0) moves by (1,2,0).
				solidNode.SolidWidth = newBox.Width;
				solidNode.SolidDepth = newBox.Height;
				Move(newCenter - oldCenter, false);
				ConstructSolidGeometry();
				return;
			}
			Poly3 oldPoly = reshapeData.oldGeo as Poly3;
			Poly3 newPoly = reshapeData.newGeo as Poly3;
			if ((oldPoly != null) && (newPoly != null)) {
				// The caller's new polygon is transformed in place into the element's local
				// coordinates before it is copied into the node.
				newPoly.Transform(transformation.Matrix.Inverse());
				CsgNodeSweep sweepNode = subtractionProps.SolidTree.Root as CsgNodeSweep;
				if (sweepNode != null) {
					sweepNode.Path.CopyValuesFrom(newPoly);
				}
				// The XY footprint is built every time but used only by extrusion and rotation
				// roots.
				Poly2 footprintPoly = new Poly2(newPoly, Util.AxisType.XY);
				CsgNodeExtrusion extrusionNode = subtractionProps.SolidTree.Root as CsgNodeExtrusion;
				if (extrusionNode != null) {
					extrusionNode.Poly.CopyValuesFrom(footprintPoly);
				}
				CsgNodeRotation rotationNode = subtractionProps.SolidTree.Root as CsgNodeRotation;
				if (rotationNode != null) {
					rotationNode.Poly.CopyValuesFrom(footprintPoly);
				}
				ConstructSolidGeometry();
			}
			return;
		}

		/// <summary>
		/// Every modification is accepted.
		/// </summary>
		public override bool IsMutableBy(Modifications modification) {
			return true; //this modification is always possible
		}

		/// <summary>
		/// Resize and MoveZ pivot on the plane point plus the element translation. For non-plane
		/// roots they pivot on the bounds' SphereCenter lowered to BoxMin.z. All other
		/// modifications use the base origin.
		/// </summary>
		public override Vector3 GetMutationOrigin(Modifications modification) {
			Vector3 origin;
			if (FlagSet.AnyFlagsSet(modification, Modifications.Resize | Modifications.MoveZ)) {
				Plane subtractionPlane = GetSubtractionPlane();
				if (subtractionPlane != null) {
					origin = subtractionPlane.GetPointInPlane();
					origin.Translate(transformation.ExtractTranslate());
				} else {
					IBounds solidBounds = solids.GetBounds();
					origin = new Vector3(solidBounds.SphereCenter);
					origin.z = solidBounds.BoxMin.z;
				}
			} else {
				origin = base.GetMutationOrigin(modification);
			}
			return origin;
		}

		/// <summary>
		/// For a plane, Resize and MoveZ are constrained to the line from the translated plane
		/// point along the plane normal, so the plane can only slide along its normal.
		/// </summary>
		public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification) {
			if (FlagSet.AnyFlagsSet(modification, Modifications.Resize | Modifications.MoveZ)) {
				Plane subtractionPlane = GetSubtractionPlane();
				if (subtractionPlane == null) {
					return base.GetMutationConstraint(tool, modification);
				}
				Vector3 wallCenter = subtractionPlane.GetPointInPlane();
				wallCenter.Translate(transformation.ExtractTranslate());
				Vector3 boundaryEndPoint = wallCenter + subtractionPlane.Normal;
				Line3 boundaryLine = new Line3(wallCenter, boundaryEndPoint);
				return new ToolConstraintLine(boundaryLine, true);
			}
			return base.GetMutationConstraint(tool, modification);
		}

		/// <summary>
		/// A clone is a new element and gets a fresh Guid. CloneUndo keeps the Guid, so an undo
		/// copy keeps the same identity.
		/// </summary>
		public override object Clone() {
			BaseSolidSubtraction solidSubtraction = new BaseSolidSubtraction(this);
			solidSubtraction.objectGuid = Guid.NewGuid();
			return solidSubtraction;
		}

		public override object CloneUndo() {
			return new BaseSolidSubtraction(this);
		}

		/// <summary>
		/// Type names come from resources; unknown cases fall back to the base names.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase) {
			switch (nameCase) {
			case TypeNameCase.Singular:
				return ResourceHelper.GetString("strSolidSubtractionSingular");
			case TypeNameCase.Plural:
				return ResourceHelper.GetString("strSolidSubtractionPlural");
			case TypeNameCase.Genitive:
				return ResourceHelper.GetString("strSolidSubtractionGenitive");
			default:
				return base.GetTypeName(nameCase);
			}
		}

		/// <summary>
		/// Returns null for null args. Otherwise it adds this element's dialog pages and sets the
		/// page dialog's preview handling to NotifyAll.
		/// </summary>
		public override IList PreparePageDialog(CyDialogPageArgs args) {
			if (args == null) {
				return null;
			}
			IList pagelinks = this.AddDialogPages(args);
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.NotifyAll;
			return pagelinks;
		}

		public override bool AllowDrawCustom {
			get {
				return false;
			}
		}

		/// <summary>
		/// Builds the scene node on first use. When the root has no SolidInfo, the geometry is
		/// constructed first, and the group is created only if SolidInfo exists afterwards. The
		/// group carries the element Guid and is marked selectable and dispose-locked.
		/// UpdateVisualizationObject runs only when no node existed on entry.
		/// </summary>
		public override ISceneNode GetVisualizationObject() {
			bool update = visualizationObject == null;
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null) {
				return null;
			}
			if (solidProps.SolidTree.Root.SolidInfo == null) {
				ConstructSolidGeometry();
			}
			if (visualizationObject == null) {
				if (solidProps.SolidTree.Root.SolidInfo != null) {
					IGroupNode group = SceneManager.CreateGroupNode();
					group.GUID = ObjectGuid;
					ISceneNode child = solidProps.SolidTree.Root.SolidInfo.GetVisualizationObject(VisualizationMaterials);
					group.AddChild(child);
					group.Selectable = true;
					group.LockDispose = true;
					visualizationObject = group;
				}
			}
			ISceneNode ret = visualizationObject;
			if (update) {
				UpdateVisualizationObject();
			}
			return ret;
		}

		/// <summary>
		/// Disposes the scene node and clears all cached geometry before adding at most one solid
		/// from CreateSolid. With missing properties or a null solid, solids stays empty. Callers
		/// that need a scene node call GetVisualizationObject afterwards.
		/// </summary>
		public override void ConstructSolidGeometry() {
			DisposeVisualizationObject(false);
			base.ClearSolidGeometry();
			solidFacePolys.Clear();
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null) {
				return;
			}
			Solid solid = solidProps.CreateSolid();
			if (solid == null) {
				return;
			}
			solids.Add(solid);
		}

		/// <summary>
		/// The detection filters are rebuilt before this element registers its mutator references.
		/// </summary>
		public override void OnReconstructReferences() {
			base.OnReconstructReferences();
			UpdateDetectionArgs();
			Mutation.AddMutatorReferences(this);
		}

		public override void OnReconstructSolidGeometry() {
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
		}

		/// <summary>
		/// Adds twelve offsets from a reference point to the four XY corners of the bounds at three
		/// heights: BoxMin.z, SphereCenter.z and BoxMax.z. The reference point is SphereCenter
		/// lowered to BoxMin.z. Example: min (0,0,0), max (4,2,2), centre (2,1,1) gives reference
		/// (2,1,0), first offset (2,1,0) and fifth offset (2,1,-1). It always returns true.
		/// </summary>
		public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification) {
			IBounds bounds = solids.GetBounds();
			Vector3 center = new Vector3(bounds.SphereCenter);
			center.z = bounds.BoxMin.z;
			toggleOffsets.Add(center - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMin.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMin.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMin.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMin.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.SphereCenter.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.SphereCenter.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.SphereCenter.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.SphereCenter.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMax.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMax.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMax.z));
			toggleOffsets.Add(center - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMax.z));
			return true;
		}

		public override bool IsHandledByAECManagerIntersection() {
			return true;
		}

		/// <summary>
		/// The element matrix is decomposed, and only its translation and Z rotation are used. The
		/// translation is mirrored across a line through centre, while the Z angle becomes 2π −
		/// angle, e.g. π/6 becomes 11π/6. The old matrix is undone by applying its inverse, and
		/// then the new one is applied. Texture transforms are mirrored across a fixed plane built
		/// from unitX and unitZ.
		/// </summary>
		public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry) {
			Vector3 scale = new Vector3();
			Vector3 worldTranslate = new Vector3();
			Vector3 worldRotation = new Vector3();
			Vector3 jobTranslate = new Vector3();
			Matrix4.Decompose(transformation.Matrix, scale, worldTranslate, worldRotation, jobTranslate);
			Line3 mirrorAxis = new Line3(center, new Vector3(new Vector2(axis).PerpendicularedRight()), 1.0);
			Vector3 mirroredTrans = new Vector3(worldTranslate);
			mirroredTrans.Mirror(mirrorAxis, true);
			Matrix4 mirroredMatrix = new Matrix4();
			mirroredMatrix.InitRotated(0.0, 0.0, 2.0 * Math.PI - worldRotation.z);
			mirroredMatrix.PostTranslate(mirroredTrans);
			Transform(transformation.Matrix.Inverse(), createUndoEntry);
			Transform(mirroredMatrix, createUndoEntry);
			foreach (Transform3D transform in SolidProps.TextureTransformList) {
				transform.Mirror(new Plane(Vector3.unitX, Vector3.unitZ));
			}
		}

		#region ICustomTaskProvider Members

		/// <summary>
		/// Adds <see cref="CustomTask"/>s to a custom task list,
		/// which will be appended to the default tasks of the object.
		/// This enables derived rehsapeable objects to provide additional context menu entries.
		/// </summary>
		/// <param name="customTasks">the task list to be filled with custom tasks</param>
		/// <returns>true, if the custom tasks list was successfully filled, false otherwise</returns>
		public bool AddCustomTasks(CustomTaskList customTasks) {
			// A null list is rejected with an exception rather than ignored.
			if (customTasks == null) {
				throw new BaseArgumentNullException("customTasks");
			}
			// Only leaf plane and sweep roots offer the invert-direction task, and both use the
			// same menu label. The method returns true even when no task was added.
			SolidSubtractionProperties solidProps = ValidSolidProps;
			if (solidProps != null) {
				if (solidProps.SolidTree.Root.IsLeaf) {
					if (solidProps.SolidTree.Root is CsgNodePlane) {
						customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuInvertPolyDirection"), new EventHandler(InvertPlaneDirection), Shortcut.None));
					}
					if (solidProps.SolidTree.Root is CsgNodeSweep) {
						customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuInvertPolyDirection"), new EventHandler(InvertSweepDirection), Shortcut.None));
					}
				}
			}
			return true;
		}

		#endregion

		#region IReshapeable Members

		/// <summary>
		/// Checks if this reshapeable object is modifiable by the specified modification,
		/// which is specific for the Reshape tool.
		/// </summary>
		/// <param name="modification">the reshape modification in question</param>
		/// <returns>true, if this reshapeable object supports the modification, false otherwise</returns>
		/// <remarks>if the in the Reshaping mode selected object doesn't support any of the corresponding
		/// ReshapeTool's modifications (but e.g. only the DoNothing modification), the reshaping will not been started.</remarks>
		public bool IsModifiableBy(ReshapeModifications modification) {
			// Leaf extrusion, rotation and sweep roots accept any reshape modification. Other
			// leaves accept only modifications that include Resize, e.g. Resize combined with
			// other flags. Invalid or non-leaf trees accept none.
			SolidSubtractionProperties solidProps = ValidSolidProps;
			if (solidProps == null) {
				return false;
			}
			if (!solidProps.SolidTree.Root.IsLeaf) {
				return false;
			}
			if ((solidProps.SolidTree.Root is CsgNodeExtrusion) || (solidProps.SolidTree.Root is CsgNodeRotation) || (solidProps.SolidTree.Root is CsgNodeSweep)) {
				return true;
			}
			if ((modification & ReshapeModifications.Resize) == ReshapeModifications.Resize) {
				return true;
			}
			return false;
		}

		public bool AlwaysReshape3D {
			get {
				return false;
			}
		}

		/// <summary>
		/// Returns the editable shape in world coordinates: the sweep path, the extrusion or
		/// rotation profile, or a SolidWidth by SolidDepth rectangle centred on the local origin.
		/// Example: width 2 and depth 1 give corner (-1,-0.5,0) with size 2 by 1. Non-leaf or
		/// unknown roots give null.
		/// </summary>
		public IGeo3D GeometricData {
			get {
				SolidSubtractionProperties solidProps = ValidSolidProps;
				if (solidProps == null) {
					return null;
				}
				if (!solidProps.SolidTree.Root.IsLeaf) {
					return null;
				}
				CsgNodeSweep sweepNode = solidProps.SolidTree.Root as CsgNodeSweep;
				if (sweepNode != null) {
					IGeo3D sweepedPath = (IGeo3D) ((ICloneable) sweepNode.Path).Clone();
					sweepedPath.Transform(transformation.Matrix);
					return sweepedPath;
				}
				CsgNodeExtrusion extrusionNode = solidProps.SolidTree.Root as CsgNodeExtrusion;
				if (extrusionNode != null) {
					Poly3 newPoly = new Poly3(extrusionNode.Poly);
					newPoly.Transform(transformation.Matrix);
					return newPoly;
				}
				CsgNodeRotation rotationNode = solidProps.SolidTree.Root as CsgNodeRotation;
				if (rotationNode != null) {
					Poly3 newPoly = new Poly3(rotationNode.Poly);
					newPoly.Transform(transformation.Matrix);
					return newPoly;
				}
				// The plane test comes before the general solid test, so a plane root's rectangle
				// is first placed into the plane's frame and then moved by the element matrix.
				CsgNodePlane planeNode = solidProps.SolidTree.Root as CsgNodePlane;
				if (planeNode != null) {
					Rect3 newBox = new Rect3(-0.5 * planeNode.SolidWidth, -0.5 * planeNode.SolidDepth, 0.0, planeNode.SolidWidth, planeNode.SolidDepth);
					Matrix4 planeMatrix = planeNode.Plane.CreateInverseMatrix();
					newBox.Transform(planeMatrix.Inverse());
					newBox.Transform(transformation.Matrix);
					return newBox;
				}
				CsgNodeSolid solidNode = solidProps.SolidTree.Root as CsgNodeSolid;
				if (solidNode != null) {
					Rect3 newBox = new Rect3(-0.5 * solidNode.SolidWidth, -0.5 * solidNode.SolidDepth, 0.0, solidNode.SolidWidth, solidNode.SolidDepth);
					newBox.Transform(transformation.Matrix);
					return newBox;
				}
				return null;
			}
		}

		/// <summary>
		/// Sweeps have no reshape plane. Profiles give their own plane in world coordinates, and a
		/// plane root gives its Plane directly. Any other leaf derives a plane from the element
		/// rotation.
		/// </summary>
		public Plane ReshapePlane {
			get {
				SolidSubtractionProperties solidProps = ValidSolidProps;
				if (solidProps == null) {
					return null;
				}
				if (!solidProps.SolidTree.Root.IsLeaf) {
					return null;
				}
				if (solidProps.SolidTree.Root is CsgNodeSweep) {
					return null;
				}
				CsgNodeExtrusion extrusionNode = solidProps.SolidTree.Root as CsgNodeExtrusion;
				if (extrusionNode != null) {
					Poly3 newPoly = new Poly3(extrusionNode.Poly);
					newPoly.Transform(transformation.Matrix);
					return newPoly.GetPolygonPlane();
				}
				CsgNodeRotation rotationNode = solidProps.SolidTree.Root as CsgNodeRotation;
				if (rotationNode != null) {
					Poly3 newPoly = new Poly3(rotationNode.Poly);
					newPoly.Transform(transformation.Matrix);
					return newPoly.GetPolygonPlane();
				}
				CsgNodePlane planeNode = solidProps.SolidTree.Root as CsgNodePlane;
				if (planeNode != null) {
					return planeNode.Plane;
				}
				Vector3 scale = new Vector3();
				Vector3 worldTranslate = new Vector3();
				Vector3 worldRotation = new Vector3();
				Vector3 jobTranslate = new Vector3();
				Matrix4.Decompose(transformation.Matrix, scale, worldTranslate, worldRotation, jobTranslate);
				// With no rotation the XY plane is returned, ignoring the element translation.
				if (worldRotation.NearEqual(Vector3.zeroVector)) {
					return Plane.planeXY;
				}
				// UnitZ is rotated about X, then Y, then Z by the decomposed angles, e.g. a
				// quarter turn about X alone turns it into a vector along ±Y. The plane passes
				// through the element translation.
				Vector3 planeNormal = new Vector3(Vector3.unitZ);
				if (!Util.NearZero(worldRotation.x)) {
					planeNormal.Rotate(Vector3.zeroVector, Vector3.unitX, worldRotation.x);
				}
				if (!Util.NearZero(worldRotation.y)) {
					planeNormal.Rotate(Vector3.zeroVector, Vector3.unitY, worldRotation.y);
				}
				if (!Util.NearZero(worldRotation.z)) {
					planeNormal.Rotate(Vector3.zeroVector, Vector3.unitZ, worldRotation.z);
				}
				return new Plane(planeNormal, worldTranslate);
			}
		}

		public bool IsReshapeableNumeric {
			get {
				return false;
			}
		}

		/// <summary>
		/// Reshaping is offered only in plan view, and the setter ignores assigned values.
		/// </summary>
		public AllowedReshapeViews AllowedViews {
			get {
				return AllowedReshapeViews.PlanView;
			}
			set {
			}
		}

		public bool ResizeAtOnce {
			get {
				return false;
			}
		}

		#endregion

		#region IMutatorObject Members

		/// <summary>
		/// Returns false for a null target or foil, missing properties, a target that is not a
		/// BaseObject, or when both subtraction kinds are off. A target from another document
		/// throws instead. Otherwise, with only element subtraction on, the element filter decides;
		/// with only object subtraction on, the object filter decides; with both on, either filter
		/// may match.
		/// </summary>
		public bool IsObjectInScope(IMutatorTarget mutatorTarget) {
			if (mutatorTarget == null || mutatorTarget.Foil == null) {
				return false;
			}
			if (mutatorTarget.Document != objectDocument) {
				// Ensures that only objects form the same 'world' (document) will be considered
				throw new BaseArgumentException("Handling objects from different documents!", "baseObject");
			}
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null) {
				return false;
			}
			BaseObject baseObject = mutatorTarget as BaseObject;
			if (baseObject == null) {
				return false;
			}
			if (elementDetection == null || (!solidProps.ObjectSubtraction && !solidProps.ElementSubtraction)) {
				return false;
			}
			if (!solidProps.ObjectSubtraction) {
				return elementDetection.Matches(baseObject);
			}
			if (!solidProps.ElementSubtraction) {
				return objectDetection.Matches(baseObject);
			}
			return elementDetection.Matches(baseObject) || objectDetection.Matches(baseObject);
		}

		/// <summary>
		/// Null or empty target bounds never intersect. A plane tests the target box against
		/// itself. Other roots compare the cached solids' bounds, and an empty own bounds means no
		/// intersection. Enclose is tested before Intersect, so an enclosed target reports Enclose.
		/// </summary>
		public BoundsIntersectionType CheckBounds(IBounds targetBounds) {
			if (targetBounds == null || targetBounds.Empty) {
				return BoundsIntersectionType.NotIntersect;
			}
			Plane subtractionPlane = GetSubtractionPlane();
			if (subtractionPlane != null) {
				Vector3 existSolidMin = targetBounds.BoxMin;
				Vector3 existSolidMax = targetBounds.BoxMax;
				if (subtractionPlane.EnclosesBounds(existSolidMin, existSolidMax)) {
					return BoundsIntersectionType.Enclose;
				} else if (subtractionPlane.IntersectsBounds(existSolidMin, existSolidMax)) {
					return BoundsIntersectionType.Intersect;
				} else {
					return BoundsIntersectionType.NotIntersect;
				}
			}
			IBounds ownSolidBounds = solids.GetBounds();
			if (ownSolidBounds == null || ownSolidBounds.Empty) {
				return BoundsIntersectionType.NotIntersect;
			}
			if (ownSolidBounds.EnclosesBounds(targetBounds)) {
				return BoundsIntersectionType.Enclose;
			} else if (ownSolidBounds.IntersectsBounds(targetBounds)) {
				return BoundsIntersectionType.Intersect;
			}
			return BoundsIntersectionType.NotIntersect;
		}

		/// <summary>
		/// A plane leaf yields null, because its cut is read through GetSubtractionPlane. Any other
		/// root computes a new solid from the tree rather than returning the cached solids.
		/// </summary>
		public Solid GetSubtractionSolid() {
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null || solidProps.SolidTree == null) {
				return null;
			}
			if (solidProps.SolidTree.Root.IsLeaf && (solidProps.SolidTree.Root is CsgNodePlane)) {
				return null;
			}
			return solidProps.SolidTree.Root.ComputeSolid(null);
		}

		/// <summary>
		/// Returns the plane node's own Plane object, so Move and Rotate change the node when they
		/// edit the returned plane.
		/// </summary>
		public Plane GetSubtractionPlane() {
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null || solidProps.SolidTree == null) {
				return null;
			}
			if (solidProps.SolidTree.Root.IsLeaf) {
				CsgNodePlane planeNode = solidProps.SolidTree.Root as CsgNodePlane;
				if (planeNode != null) {
					return planeNode.Plane;
				}
			}
			return null;
		}

		/// <summary>
		/// Repeats the non-preview material setup of the list constructor, but clears
		/// visualizationMaterials and resets indices before refilling them.
		/// </summary>
		public void CreateVisuMaterials() {
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps != null) {
				visualizationMaterials.Clear();
				solidProps.Materials.CloneOrInstantiateVisuMaterials();
				solidProps.Materials.ResetVisuMaterialIndices();
				solidProps.Materials.UpdateVisuMaterials(visualizationMaterials);
			}
		}

		#endregion

		/// <summary>
		/// Flipping the normal together with negating D keeps the same geometric plane but swaps
		/// its sides. Example: normal (0,0,1), D = 3 becomes (0,0,-1), D = -3, and z = 3 still
		/// satisfies normal·p = D. The edit is bracketed by InitializeUpdate and FinalizeUpdate.
		/// </summary>
		private void InvertPlaneDirection(Object sender, EventArgs e) {
			SolidSubtractionProperties solidProps = ValidSolidProps;
			if (solidProps == null) {
				return;
			}
			if (!solidProps.SolidTree.Root.IsLeaf) {
				return;
			}
			CsgNodePlane planeNode = solidProps.SolidTree.Root as CsgNodePlane;
			if (planeNode != null) {
				bool success = InitializeUpdate();
				planeNode.Plane.Normal.Invert();
				planeNode.Plane.D = -planeNode.Plane.D;
				ConstructSolidGeometry();
				FinalizeUpdate(success);
			}
		}

		/// <summary>
		/// Only a Poly3 sweep path is reversed. The solid is rebuilt inside the same update bracket
		/// as the plane inversion.
		/// </summary>
		private void InvertSweepDirection(Object sender, EventArgs e) {
			SolidSubtractionProperties solidProps = ValidSolidProps;
			if (solidProps == null) {
				return;
			}
			if (!solidProps.SolidTree.Root.IsLeaf) {
				return;
			}
			CsgNodeSweep sweep = solidProps.SolidTree.Root as CsgNodeSweep;
			if (sweep != null) {
				Poly3 sweepPath = sweep.Path as Poly3;
				if (sweepPath != null) {
					bool success = InitializeUpdate();
					sweepPath.Revert();
					ConstructSolidGeometry();
					FinalizeUpdate(success);
				}
			}
		}

		/// <summary>
		/// Both filters are created or reset before the properties check, so they are non-null
		/// afterwards even when empty. Each filter includes its category's foils and, if that
		/// category is enabled, its subtraction types minus the excluded ones. If a category is
		/// disabled, its types are added to the ignore lists of both filters.
		/// </summary>
		private void UpdateDetectionArgs() {
			if (elementDetection == null) {
				elementDetection = new ObjectDetectionArgs();
			} else {
				elementDetection.Reset();
			}
			if (objectDetection == null) {
				objectDetection = new ObjectDetectionArgs();
			} else {
				objectDetection.Reset();
			}
			SolidSubtractionProperties solidProps = SolidProps;
			if (solidProps == null) {
				return;
			}
			elementDetection.IncludeFoils.AddRange(solidProps.ElementFoils);
			if (solidProps.ElementSubtraction) {
				AECManager.SubtractionElements.FillTypeList(elementDetection.IncludeTypes);
				elementDetection.IgnoreTypes.AddRange(solidProps.ExcludedElementTypes);
			} else {
				AECManager.SubtractionElements.FillTypeList(elementDetection.IgnoreTypes);
				AECManager.SubtractionElements.FillTypeList(objectDetection.IgnoreTypes);
			}
			objectDetection.IncludeFoils.AddRange(solidProps.ObjectFoils);
			if (solidProps.ObjectSubtraction) {
				AECManager.SubtractionObjects.FillTypeList(objectDetection.IncludeTypes);
				objectDetection.IgnoreTypes.AddRange(solidProps.ExcludedObjectTypes);
			} else {
				AECManager.SubtractionObjects.FillTypeList(objectDetection.IgnoreTypes);
				AECManager.SubtractionObjects.FillTypeList(elementDetection.IgnoreTypes);
			}
		}

		/// <summary>
		/// Draws the twelve edges of the node's bounding box as lines on the scene node. Points 0–3
		/// form the top rectangle at BoxMax.z, points 4–7 form the bottom rectangle at BoxMin.z,
		/// and the last four lines join them vertically. Lines accumulate until a caller clears
		/// Lines3D.
		/// </summary>
		private void ShowNodeBounds(CsgTreeNode node) {
			if (node == null) {
				return;
			}
			if (visualizationObject == null) {
				visualizationObject = GetVisualizationObject();
			}
			CsgSolidInfo solidInfo = node.SolidInfo;
			if (solidInfo == null || solidInfo.Bounds.Empty) {
				return;
			}
			Vector3 pnt0 = new Vector3(solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMax.z);
			Vector3 pnt1 = new Vector3(solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMax.z);
			Vector3 pnt2 = new Vector3(solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMax.z);
			Vector3 pnt3 = new Vector3(solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMax.z);
			Vector3 pnt4 = new Vector3(solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMin.z);
			Vector3 pnt5 = new Vector3(solidInfo.Bounds.BoxMin.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMin.z);
			Vector3 pnt6 = new Vector3(solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMax.y, solidInfo.Bounds.BoxMin.z);
			Vector3 pnt7 = new Vector3(solidInfo.Bounds.BoxMax.x, solidInfo.Bounds.BoxMin.y, solidInfo.Bounds.BoxMin.z);
			createLine(pnt0, pnt1);
			createLine(pnt1, pnt2);
			createLine(pnt2, pnt3);
			createLine(pnt3, pnt0);
			createLine(pnt4, pnt5);
			createLine(pnt5, pnt6);
			createLine(pnt6, pnt7);
			createLine(pnt7, pnt4);
			createLine(pnt4, pnt0);
			createLine(pnt5, pnt1);
			createLine(pnt6, pnt2);
			createLine(pnt7, pnt3);
		}

		/// <summary>
		/// The endpoints are copied into a new coloured line, which is parented to the scene node.
		/// Nothing is drawn when there is no scene node or an endpoint is null.
		/// </summary>
		private void createLine(Vector3 wcFrom, Vector3 wcFrom1) {
			if (visualizationObject == null || wcFrom == null || wcFrom1 == null) {
				return;
			}
			ColoredLine3 line = new ColoredLine3();
			line.Line.p1.CopyValuesFrom(wcFrom);
			line.Line.p2.CopyValuesFrom(wcFrom1);
			line.ParentNode = visualizationObject;
			visualizationObject.Lines3D.Add(line);
		}

		#region ISnapable Members

		/// <summary>
		/// Any other snap object is accepted.
		/// </summary>
		public bool CheckValid(ISnapable otherSnabObject) {
			return true;
		}

		public virtual SnapOptions SnapOptions {
			get {
				return SnapOptions.None;
			}
		}

		public Vector3List RestrictedDirs {
			get {
				return null;
			}
		}

		/// <summary>
		/// In 2D views the snap geometry is the bounding-box polygon of the 2D representation; for
		/// a plane that is the box of its two-point segment. Other views yield null.
		/// </summary>
		public IGeo3D GetSnapGeo(ViewMan viewMan) {
			if (viewMan is ViewMan2D) {
				return new Poly3(new Poly2(GetPoly2D((ViewMan2D) viewMan)).GetBBox().CreatePolygon());
			}
			return null;
		}

		public List<Type> IncludeSnapTypes {
			get {
				return null;
			}
		}

		public bool IgnoreSnapRadius {
			get {
				return false;
			}
		}

		#endregion
	}
}
