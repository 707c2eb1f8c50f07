/*
 * Wraps a constructive solid geometry tree, held as a SolidConstructionProperties entry in the
 * element's property list, as a document element that can be drawn, edited, reshaped, cut by
 * mutators and measured. The constructors build that entry from a property list, or from a clone
 * of another element's properties after merging, separating, isolating or splitting its tree, and
 * each of them then fills this element's visualization material list from the properties'
 * materials. ConstructSolidGeometry asks the properties for a Solid and stores it in the inherited
 * solids list, which bounds, mutation cuts, volume and area read. The scene node and the top-view
 * faces are taken from the root node's solid info instead. Moves, rotations and transforms go both
 * to the inherited element transformation and to the root node's transformation. The serialized
 * isMirrored flag reverts the built solid and the faces of the scene node.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;

using CyHLF = Torvolio.PrilaZo.IO.TorvolioChunkIDs;

namespace Torvolio.CaltaRa.Elements
{
    using SolidConstruction;

    /// <summary>
    /// The ClassVersion value equals classVersion, which GetObjectData writes into ObjectVersion;
    /// the deserializing constructor reads isMirrored only for stored versions of 100 and above.
    /// </summary>
    [Serializable()]
    [ClassVersion(105)]
    public class BaseSolidConstruction : AECElement, ICustomTaskProvider, IReshapeable, IVolumeProvider, IAreaProvider, ISnapable
    {
        /// <summary>
        /// Stored as ObjectVersion by GetObjectData, so loading code can test which fields a stream
        /// holds, as the deserializing constructor does with version 100.
        /// </summary>
        private const int classVersion = 105;
        
        #region private class variables
        /// <summary>
        /// Toggled by Mirror(Plane, bool) and settable through IsMirrored; when true,
        /// ConstructSolidGeometry reverts the built solid and GetVisualizationObject reverts the
        /// faces of the scene node. Copied by the copy constructor and serialized under the key
        /// "isMirrored".
        /// </summary>
        private bool isMirrored = false;
        #endregion

        #region private properties

        /// <summary>
        /// Returns the solid properties only when they carry a tree with a root, so callers that go
        /// on to use SolidTree.Root need a single null test instead of three.
        /// </summary>
        private SolidConstructionProperties property_SolidConstructionProperties
        {
            get
            {
                SolidConstructionProperties solidProps = this.SolidProps;
                if (solidProps == null || solidProps.SolidTree == null || solidProps.SolidTree.Root == null)
                    return null;
                return solidProps;
            }
        }

        #endregion


        #region public class constructors

        /// <summary>
        /// Takes only property objects whose BaseObjectType is exactly this class; entries for
        /// other element types in the list are skipped. A preview object keeps the passed
        /// instances, while a real object stores the clones returned by Clone. Materials follow the
        /// same split: a preview instantiates visualization materials, a real object clones or
        /// instantiates them, and both then pass this element's visualization material list to
        /// UpdateVisuMaterials.
        /// </summary>
        public BaseSolidConstruction(Document doc, IList propsList, bool previewObject)
            : base(doc)
        {
            Type classType = typeof(BaseSolidConstruction);
            foreach (object o in propsList)
            {
                BaseProperties curProps = o as BaseProperties;
                if (curProps != null && curProps.BaseObjectType == classType)
                    this.objectProps.Add(previewObject ? curProps : (BaseProperties)curProps.Clone());
            }
            SolidConstructionProperties spProps = this.SolidProps;
            if (spProps != null)
            {
                if (previewObject)
                    spProps.Materials.InstantiateVisuMaterials(true);
                else
                    spProps.Materials.CloneOrInstantiateVisuMaterials();
                spProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            }
        }
        /// <summary>
        /// Works on a clone of the subject's properties and merges the operands' trees into it with
        /// the given boolean operation. The three material calls that follow appear in the same
        /// order in every tree-derived constructor: clone or instantiate, reset the visualization
        /// indices, then fill this element's list.
        /// </summary>
        public BaseSolidConstruction(Document doc, BaseSolidConstruction subject, List<BaseSolidConstruction> operands, BooleanOperation booleanOperation)
            : base(doc)
        {
            SolidConstructionProperties subjectProps = (SolidConstructionProperties)subject.SolidProps.Clone();
            this.objectProps.Add(subjectProps);
            subjectProps.MergeTrees(operands, booleanOperation);
            subjectProps.Materials.CloneOrInstantiateVisuMaterials();
            subjectProps.Materials.ResetVisuMaterialIndices();
            subjectProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
        }
        /// <summary>
        /// Keeps the leaf at leafIndex, separated out of a clone of the subject's tree. A false
        /// result from SeparateLeaf throws, so the constructor never returns an element whose tree
        /// edit failed, and the material work is skipped in that case.
        /// </summary>
        public BaseSolidConstruction(Document doc, BaseSolidConstruction subject, int leafIndex)
            : base(doc)
        {
            SolidConstructionProperties subjectProps = (SolidConstructionProperties)subject.SolidProps.Clone();
            this.objectProps.Add(subjectProps);
            if (!subjectProps.SeparateLeaf(leafIndex))
                throw new BaseInvalidOperationException("Tree separation failed.");
            subjectProps.Materials.CloneOrInstantiateVisuMaterials();
            subjectProps.Materials.ResetVisuMaterialIndices();
            subjectProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
        }
        /// <summary>
        /// Same pattern as the index-based constructor, but IsolateLeaf receives the node instance
        /// itself rather than a position; a false result throws before any material is touched.
        /// </summary>
        public BaseSolidConstruction(Document doc, BaseSolidConstruction subject, CsgTreeNode leafNode)
            : base(doc)
        {
            SolidConstructionProperties subjectProps = (SolidConstructionProperties)subject.SolidProps.Clone();
            this.objectProps.Add(subjectProps);
            if (!subjectProps.IsolateLeaf(leafNode))
                throw new BaseInvalidOperationException("Tree isolation failed.");
            subjectProps.Materials.CloneOrInstantiateVisuMaterials();
            subjectProps.Materials.ResetVisuMaterialIndices();
            subjectProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
        }
        /// <summary>
        /// Splits the root of the cloned tree with splitPlane. Failure throws before the material
        /// steps, as in the other tree-derived constructors.
        /// </summary>
        public BaseSolidConstruction(Document doc, BaseSolidConstruction subject, Plane splitPlane)
            : base(doc)
        {
            SolidConstructionProperties subjectProps = (SolidConstructionProperties)subject.SolidProps.Clone();
            this.objectProps.Add(subjectProps);
            if (!subjectProps.SplitRoot(splitPlane))
                throw new BaseInvalidOperationException("Split operation failed.");
            subjectProps.Materials.CloneOrInstantiateVisuMaterials();
            subjectProps.Materials.ResetVisuMaterialIndices();
            subjectProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
        }
        /// <summary>
        /// Copy constructor used by Clone and CloneUndo. Only isMirrored is copied here; everything
        /// else comes from the base copy constructor.
        /// </summary>
        public BaseSolidConstruction(BaseSolidConstruction source)
            : base(source)
        {
            this.isMirrored = source.isMirrored;
        }
        /// <summary>
        /// Deserializing constructor. Streams older than version 100 have no isMirrored entry and
        /// keep the default false; any exception while reading is swallowed, which also leaves the
        /// flag false.
        /// </summary>
        protected BaseSolidConstruction(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            try
            {
                if (this.ObjectVersion >= 100)
                    this.isMirrored = info.GetBoolean("isMirrored");
            }
            catch { }
        }

        #endregion

        #region public class properties

        /// <summary>
        /// Looks up the SolidConstructionProperties entry in the element's property list and gives
        /// null when none is there. Unlike the private property it does not check the tree or root,
        /// so callers must test those themselves.
        /// </summary>
        [AssignablePropertyAttribute(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Include)]
        public SolidConstructionProperties SolidProps
        {
            get
            {
                return this.objectProps.GetTypedObject(typeof(SolidConstructionProperties)) as SolidConstructionProperties;
            }
        }

        #endregion

        #region ICyBaseObject Implementation

        #region Handling of dialog events

        /// <summary>
        /// Reacts to edits made in the element's dialog. A null event or null inner event is
        /// handled as a full apply: materials are rebuilt, the solid is reconstructed and a new
        /// scene node is made. Otherwise the change reason selects a narrower update, and reasons
        /// not listed do nothing beyond the base handling.
        /// </summary>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            SolidConstructionProperties solidProps = this.SolidProps;
            if (solidProps == null)
                return;
            // Only a single-node tree copies its node transformation into the element
            // transformation; a composite tree leaves the element transformation as it was.
            if (solidProps.SolidTree.Root.IsLeaf)
                this.transformation.Matrix.CopyValuesFrom(solidProps.SolidTree.Root.Transformation);
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                // Full apply: the list is emptied first so UpdateVisuMaterials refills it from
                // reset indices, and only then are the solid and the scene node rebuilt so they
                // are made with the new materials.
                this.visualizationMaterials.Clear();
                solidProps.Materials.ResetVisuMaterialIndices();
                solidProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                this.ConstructSolidGeometry();
                this.visualizationObject = this.GetVisualizationObject();
                // Draws the bounding box lines of the node still selected in the tree onto the
                // scene node just created.
                if (solidProps.SelectedNode != null)
                    this.ShowTreeNodeSolidInfo(solidProps.SelectedNode);
                return;
            }
            switch (eventArgs.EventArgs.Reason)
            {
                case DialogChangeReason.SelectionChanged:   // Tree selection has been changed.
                    // The selected node comes from the dialog's event data; any value that is not
                    // a CsgTreeNode makes it null, which clears the selection. The old box lines
                    // are cleared before the new box is drawn, so only the current selection's box
                    // is shown.
                    solidProps.SelectedNode = eventArgs.EventArgs.Data as CsgTreeNode;
                    if (this.visualizationObject == null)
                        this.visualizationObject = this.GetVisualizationObject();
                    if (this.visualizationObject != null)
                        this.visualizationObject.Lines3D.Clear();
                    if (solidProps.SelectedNode != null)
                        this.ShowTreeNodeSolidInfo(solidProps.SelectedNode);
                    break;
                // These four reasons change only appearance, so the existing solid is kept and
                // only the scene node is refreshed.
                case DialogChangeReason.Color:              // Color has been changed.
                case DialogChangeReason.Transparency:       // Transparency has been changed.
                case DialogChangeReason.ShowMaterial:       // Show material has been changed.
                case DialogChangeReason.VisualParamChanged:
                    this.UpdateVisualizationObject();
                    break;
                // A material change repeats the full rebuild: the visualization indices are reset
                // and the scene node is created again against the refilled material list.
                case DialogChangeReason.Material:           // Material has been changed.
                    this.visualizationMaterials.Clear();
                    solidProps.Materials.ResetVisuMaterialIndices();
                    solidProps.Materials.UpdateVisuMaterials(this.visualizationMaterials);
                    this.ConstructSolidGeometry();
                    this.visualizationObject = this.GetVisualizationObject();
                    if (solidProps.SelectedNode != null)
                        this.ShowTreeNodeSolidInfo(solidProps.SelectedNode);
                    break;
                default:
                    break;
            }
        }

        #endregion

        /// <summary>
        /// When a material is dropped onto the canvas or onto the whole scene, the matching
        /// visualization material's cached texture image in Tag is disposed and Tag set to null, so
        /// no disposed image stays referenced. Materials whose Tag holds no Image are left alone.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            base.UpdateModified(eventArgs);

            if (eventArgs.Description == BaseObjectEventDescription.DroppedOnCanvas
                || eventArgs.Description == BaseObjectEventDescription.DroppedOnSceneAll)
            {
                BaseObjectEventDroppedMaterial droppedNode = eventArgs.Data as BaseObjectEventDroppedMaterial;
                if (droppedNode != null)
                {
                    IMaterial mat = this.SolidProps.Materials.FindVisuMaterial(droppedNode.materialGuid);
                    if (mat != null)
                    {
                        Image texImg = mat.Tag as Image;
                        if (texImg != null)
                        {
                            texImg.Dispose();
                            mat.Tag = null;
                        }
                    }
                }
            }
        }

        #region public methods to handle 2D representation of the AEC-Element

        /// <summary>
        /// Top view: with ShowMaterial, the fill starts from the first material's fill style, so at
        /// least one material is expected, and only upward-facing faces of the root solid are
        /// inserted as movable, modifiable, visible polygons; without it, the generic solid 2D
        /// representation is drawn starting from an empty fill. Both styles pass through
        /// CreateCustomDrawProps first. Section views get the outline with an empty fill; other
        /// view types get nothing.
        /// </summary>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            SolidConstructionProperties solidProps = this.SolidProps;
            if (solidProps == null)
                return;
            if (viewMan is ViewManTopView)
            {
                HatchFillProperties fillProps = solidProps.ShowMaterial ? solidProps.Materials[0].FillStyle : HatchFillProperties.Empty;
                LineProperties lineProps = solidProps.LineProps;
                base.CreateCustomDrawProps(ref lineProps, ref fillProps);
                if (solidProps.ShowMaterial)
                {
                    foreach (CsgSolidFace solidFace in solidProps.SolidTree.Root.SolidInfo.Faces)
                    {
                        // A face counts as upward only when its normal z is positive and not near
                        // zero: a bottom face with normal (0, 0, -1) is skipped, and so is a wall
                        // whose small positive z is accepted by Util.NearZero.
                        if (solidFace.Plane.Normal.z > 0 && !Util.NearZero(solidFace.Plane.Normal.z))
                        {
                            viewMan.InsertPoly3Ex(this, solidFace.Poly, lineProps, fillProps,
                                 V2DObjectBehaviorFlags.Movable | V2DObjectBehaviorFlags.Modifiable | V2DObjectBehaviorFlags.Visible);
                        }
                    }
                }
                else
                    this.InsertSolid2DRep(viewMan, lineProps, fillProps);
            }
            else if (viewMan is ViewManSection)
                this.InsertSolid2DRep(viewMan, solidProps.LineProps, HatchFillProperties.Empty);
        }

        #endregion

        #region ICyTransformableObject Implementation

        /// <summary>
        /// The base moves the element transformation; the root node's transformation gets the same
        /// translation post-applied. Without a tree root only the base move happens.
        /// </summary>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            base.Move(translation, createUndoEntry);

            SolidConstructionProperties solidProps = this.property_SolidConstructionProperties;
            if (solidProps != null)
                solidProps.SolidTree.Root.Transformation.PostTranslate(translation);
        }

        /// <summary>
        /// Builds the rotation about center and axis once and post-concatenates it to the root
        /// node's transformation, matching what the base applied to the element.
        /// </summary>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            SolidConstructionProperties solidProps = this.property_SolidConstructionProperties;
            if (solidProps != null)
            {
                Matrix4 rotationMatrix = Matrix4.Rotation(center, axis, angle);
                solidProps.SolidTree.Root.Transformation.PostConcat(rotationMatrix);
            }
        }

        /// <summary>
        /// The matrix is post-concatenated to the root node unchanged, so calls made through this
        /// method, such as the two Transform calls in Mirror(Vector3, Vector3, bool), reach the
        /// root node as well.
        /// </summary>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            base.Transform(matrix, createUndoEntry);

            SolidConstructionProperties solidProps = this.property_SolidConstructionProperties;
            if (solidProps != null)
                solidProps.SolidTree.Root.Transformation.PostConcat(matrix);
        }

        #endregion

        #region ICyReshapeableObject Implementation

        /// <summary>
        /// Applies a reshape only to a single-node tree with both old and new geometry given. A
        /// rectangle pair resizes a solid root and moves the element by the shift of the centre; a
        /// polygon pair is brought into local coordinates and copied into the sweep path or into
        /// the 2D profile of an extrusion or rotation. Either branch rebuilds the solid; other
        /// geometry types change nothing.
        /// </summary>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);

            SolidConstructionProperties solidProps = this.property_SolidConstructionProperties;
            if (solidProps == null)
                return;

            if (reshapeData == null || reshapeData.oldGeo == null || reshapeData.newGeo == null)
                return;
            if (!solidProps.SolidTree.Root.IsLeaf)
                return;

            // Width goes to SolidWidth and Height to SolidDepth. Example: an old rectangle centred
            // at (0,0,0) and a new 2 by 3 one centred at (1,0,0) set width 2 and depth 3 and move
            // the element and root node by (1,0,0) without an undo entry.
            Rect3 oldRect3 = reshapeData.oldGeo as Rect3;
            Rect3 newRect3 = reshapeData.newGeo as Rect3;
            CsgNodeSolid cnb = solidProps.SolidTree.Root as CsgNodeSolid;
            if (oldRect3 != null && newRect3 != null && cnb != null)
            {
                Vector3 origCenter = oldRect3.GetCenter();
                Vector3 newCenter = newRect3.GetCenter();
                cnb.SolidWidth = newRect3.Width;
                cnb.SolidDepth = newRect3.Height;
                this.Move(newCenter - origCenter, false);
                this.ConstructSolidGeometry();
                return;
            }
            Poly3 oldPoly3 = reshapeData.oldGeo as Poly3;
            Poly3 newPoly3 = reshapeData.newGeo as Poly3;
            if (oldPoly3 != null && newPoly3 != null)
            {
                // Transforms newPoly3 itself with the inverse element matrix, so the reshape
                // data's new geometry is in local coordinates after this call.
                newPoly3.Transform(this.transformation.Matrix.Inverse());
                CsgNodeSweep sweepNode = solidProps.SolidTree.Root as CsgNodeSweep;
                if (sweepNode != null)
                    sweepNode.Path.CopyValuesFrom(newPoly3);
                // The same 2D polygon, built from the local points with AxisType.Z, is offered to
                // both the extrusion and the rotation node; only the node type matching the root
                // takes it.
                Poly2 poly2 = new Poly2(newPoly3, Util.AxisType.Z);
                CsgNodeExtrusion extrusion = solidProps.SolidTree.Root as CsgNodeExtrusion;
                if (extrusion != null)
                    extrusion.Poly.CopyValuesFrom(poly2);
                CsgNodeRotation rotation = solidProps.SolidTree.Root as CsgNodeRotation;
                if (rotation != null)
                    rotation.Poly.CopyValuesFrom(poly2);
                this.ConstructSolidGeometry();
                return;
            }
        }

        #endregion

        #region ICyMutationalObject Implementation

        /// <summary>
        /// Every kind of modification is accepted.
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            return true;
        }

        /// <summary>
        /// For mirror or rotate, the origin is the bounding sphere centre dropped to the bottom of
        /// the box. Example: a box from (0,0,0) to (2,4,6) with sphere centre (1,2,3) gives
        /// (1,2,0). Other modifications use the base origin.
        /// </summary>
        public override Vector3 GetMutationOrigin(Modifications modification)
        {
            Vector3 result;
            if (FlagSet.AnyFlagsSet(modification, Modifications.Mirror | Modifications.Rotate))
            {
                IBounds bounds = this.solids.GetBounds();
                result = new Vector3(bounds.SphereCenter);
                result.z = bounds.BoxMin.z;
            }
            else
                result = base.GetMutationOrigin(modification);
            return result;
        }

        #endregion

        #region ICloneable Implementation

        /// <summary>
        /// Clone assigns a new object GUID so the copy is a separate document object; CloneUndo
        /// uses the copy constructor without assigning a new GUID.
        /// </summary>
        public override object Clone()
        {
            return new BaseSolidConstruction(this) { objectGuid = System.Guid.NewGuid() };
        }
        public override object CloneUndo()
        {
            return new BaseSolidConstruction(this);
        }

        #endregion

        /// <summary>
        /// Singular, plural and genitive names come from resource strings; other cases fall back to
        /// the base name.
        /// </summary>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    return ResourceHelper.GetString("strSolidConstructionSingular");
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strSolidConstructionPlural");
                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strSolidConstructionGenitive");
                default:
                    return base.GetTypeName(nameCase);
            }
        }
        /// <summary>
        /// Returns null for null args; otherwise adds the pages and sets PreviewEventHandling to
        /// None on the page dialog before returning the page list.
        /// </summary>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            if (args == null)
                return null;
            IList pageList = this.AddDialogPages(args);
            args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;
            return pageList;
        }

        #endregion

        #region ICyDocumentObject Implementation

        #region Handling of 2D representation changes

        /// <summary>
        /// With ShowMaterial, one fill style per material in material order, so no materials give
        /// an empty list; without it, a single empty fill.
        /// </summary>
        public override List<HatchFillProperties> OrigFillProps
        {
            get
            {
                List<HatchFillProperties> fpList = new List<HatchFillProperties>();
                if (!this.SolidProps.ShowMaterial)
                    fpList.Add(HatchFillProperties.Empty);
                else
                {
                    foreach (IAECMaterial currMat in this.SolidProps.Materials)
                        fpList.Add(currMat.FillStyle);
                }
                return fpList;
            }
        }

        /// <summary>
        /// Comes straight from the solid properties, so like OrigFillProps it needs SolidProps to
        /// exist.
        /// </summary>
        public override LineProperties OrigLineProps
        {
            get { return this.SolidProps.LineProps; }
        }

        #endregion

        #region 3D-Visualization object
        /// <summary>
        /// Builds the scene node lazily: the solid is constructed first when the root has no solid
        /// info, and a group node carrying the element GUID is wrapped around the root solid info's
        /// node, made selectable and given LockDispose. visuCreated is taken before anything else,
        /// so UpdateVisualizationObject runs only on a call that started with no node. Returns null
        /// without solid properties or when no solid info could be built.
        /// </summary>
        public override ISceneNode GetVisualizationObject()
        {
            bool visuCreated = this.visualizationObject == null;

            SolidConstructionProperties solidProps = this.SolidProps;
            if (solidProps == null)
                return null;
            if (solidProps.SolidTree.Root.SolidInfo == null)
                this.ConstructSolidGeometry();
            if (this.visualizationObject == null && solidProps.SolidTree.Root.SolidInfo != null)
            {
                IGroupNode groupNode = SceneManager.CreateGroupNode();
                groupNode.GUID = this.ObjectGuid;
                ISceneNode visuNode = solidProps.SolidTree.Root.SolidInfo.GetVisualizationObject(this.VisualizationMaterials);
                // Mirrored elements get the faces of their scene node reverted, alongside the
                // reverted solid from ConstructSolidGeometry.
                if (this.isMirrored)
                    visuNode.RevertFaces(true);
                groupNode.AddChild(visuNode);
                groupNode.Selectable = true;
                groupNode.LockDispose = true;
                this.visualizationObject = groupNode;
            }
            ISceneNode vObj = this.visualizationObject;
            if (visuCreated)
                this.UpdateVisualizationObject();
            return vObj;
        }
        /// <summary>
        /// Disposes the scene node, calls ClearSolidGeometry and empties the face polygon cache
        /// before building, so an early return for missing properties or a null solid happens after
        /// all three. Emptying the cache here makes EnsureSolidFacePolys recompute faces after
        /// every rebuild.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            this.DisposeVisualizationObject(false);
            base.ClearSolidGeometry();
            this.solidFacePolys.Clear();

            SolidConstructionProperties solidProps = this.SolidProps;
            if (solidProps == null)
                return;

            Solid currSolid = solidProps.CreateSolid();
            if (currSolid == null)
                return;

            if (this.isMirrored)
                currSolid.Revert();
            this.solids.Add(currSolid);
        }
        /// <summary>
        /// The first material's fill is used only when a solid is given, ShowMaterial is set and at
        /// least one material exists; a null fill style from that material also falls back to the
        /// empty fill.
        /// </summary>
        public override void GetSolidFillProperties(Solid solid, out HatchFillProperties fillProps)
        {
            if (solid != null && this.SolidProps.ShowMaterial && this.SolidProps.Materials.Count > 0)
            {
                fillProps = this.SolidProps.Materials[0].FillStyle;
                if (fillProps != null)
                    return;
            }
            fillProps = HatchFillProperties.Empty;
        }
        /// <summary>
        /// Runs the base reconstruction handling first, then rebuilds this element's solid from its
        /// properties.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();
            this.ConstructSolidGeometry();
        }

        #endregion

        #region Handling of special actions

        /// <summary>
        /// Adds twelve offsets from a reference point, the sphere centre's x and y at the box's
        /// lowest z, to points of the box: four bottom corners, four points at sphere centre height
        /// on the vertical edges, then four top corners, each ring ordered min/min, max/min,
        /// max/max, min/max in x/y. Example: box (0,0,0)-(2,2,2) with centre (1,1,1) gives a first
        /// offset of (1,1,0). Returns true in every case.
        /// </summary>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            IBounds bounds = this.solids.GetBounds();
            Vector3 offset3 = new Vector3(bounds.SphereCenter);
            offset3.z = bounds.BoxMin.z;

            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMin.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMin.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMin.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMin.z));


            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.SphereCenter.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.SphereCenter.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.SphereCenter.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.SphereCenter.z));


            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMin.x, bounds.BoxMin.y, bounds.BoxMax.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMax.x, bounds.BoxMin.y, bounds.BoxMax.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMax.x, bounds.BoxMax.y, bounds.BoxMax.z));
            toggleOffsets.Add(offset3 - new Vector3(bounds.BoxMin.x, bounds.BoxMax.y, bounds.BoxMax.z));
            return true;
        }


        #endregion
        #endregion

        #region ICyMutatorReceiverObject Implementation
        /// <summary>
        /// For an element intersected by mutators, each mutator whose bounds check reports
        /// Intersection cuts every solid: first by subtracting its subtraction solid, then by
        /// splitting with its subtraction plane and keeping the positive side. An element that is
        /// only made invisible by mutators is removed from the views and not cut.
        /// </summary>
        public override void DoMutation()
        {
            if (this.IsIntersectedByMutator())
            {
                if (this.MutatorReferences != null)
                {
                    bool firstCut = false;
                    IBounds myBounds = this.GetBounds();
                    // Missing or empty bounds end the method before any view removal, so the
                    // element stays in the views as it was.
                    if (myBounds == null || myBounds.Empty)
                        return;
                    foreach (IMutatorObject mutator in this.MutatorReferences)
                    {
                        if (mutator.CheckBounds(myBounds) == BoundsIntersectionType.Intersection)
                        {
                            // Removal from the views happens once, at the first intersecting
                            // mutator; firstCut then decides whether the solid info rebuild and
                            // the reinsertion run. Mutators without an intersection change
                            // nothing.
                            if (!firstCut)
                            {
                                this.objectDocument.ViewManRemove(this, false);
                                firstCut = true;
                            }
                            Solid remSolid = mutator.GetSubtractionSolid();
                            if (remSolid != null)
                            {
                                foreach (Solid solid in this.Solids)
                                {
                                    try
                                    {
                                        // Each solid receives its own clone of the subtraction
                                        // solid, so remSolid stays available for the next solid
                                        // and is disposed once afterwards. A BaseException is
                                        // ignored and any other exception logged; either way the
                                        // loop goes on with the next solid.
                                        Solid currSolid = (Solid)remSolid.Clone();
                                        solid.Difference(currSolid);
                                        currSolid.Dispose();
                                    }
                                    catch (BaseException) { }
                                    catch (Exception ex)
                                    {
                                        Logging.Log(this, ex);
                                    }
                                }
                                remSolid.Dispose();
                            }
                            Plane subtrPlane = mutator.GetSubtractionPlane();
                            if (subtrPlane != null)
                            {
                                for (int i = 0; i < solids.Count; i++)
                                {
                                    try
                                    {
                                        // Splits a Solid built from the current one. The positive
                                        // side replaces the original only when it is not empty, so
                                        // a plane that leaves nothing on the positive side keeps
                                        // the solid whole; the working solid and the negative side
                                        // are disposed in both cases.
                                        Solid baseSolid = new Solid(solids[i]);
                                        Solid posSolid = new Solid();
                                        Solid negSolid = new Solid();
                                        baseSolid.Split(subtrPlane, posSolid, negSolid, -182);
                                        baseSolid.Dispose();
                                        negSolid.Dispose();
                                        if (!posSolid.IsEmpty)
                                        {
                                            solids[i].Dispose();
                                            solids[i] = posSolid;
                                        }
                                        else
                                        {
                                            posSolid.Dispose();
                                        }
                                    }
                                    catch (BaseException) { }
                                    catch (Exception ex)
                                    {
                                        Logging.Log(this, ex);
                                    }
                                }
                            }
                        }
                    }
                    if (firstCut)
                    {
                        DisposeVisualizationObject(false);
                        // The root's solid info is rebuilt from the first solid only, after the
                        // scene node is disposed, and the element is then put back into the views.
                        SolidProps.SolidTree.Root.RebuildSolidInfo(this.solids[0]);
                        this.objectDocument.ViewManInsert(this, false);
                    }
                }
            }
            else if (this.IsInvisibleByMutator())
            {
                this.objectDocument.ViewManRemove(this, false);
            }
        }
        #endregion

        #region ICustomTaskProvider Implementation

        /// <summary>
        /// A null list throws. With exactly two selected objects the menu holds only the mutator
        /// task or nothing: it is offered when either object is a BaseOpening, or when either is a
        /// BMeshObject and the root is a box; otherwise false is returned. Any other selection
        /// offers saving and conversion to a subtraction, plus direction inversion for a single
        /// sweep node, and returns true.
        /// </summary>
        public bool AddCustomTasks(CustomTaskList customTasks)
        {
            if (customTasks == null)
                throw new BaseArgumentNullException("customTasks");
            if (this.Document.SelectedObjects.Count == 2)
            {
                BaseOpening opening = this.Document.SelectedObjects[0] as BaseOpening;
                BaseOpening another = this.Document.SelectedObjects[1] as BaseOpening;
                if (opening == null && another == null)
                {
                    BMeshObject enhancedOpening = this.Document.SelectedObjects[0] as BMeshObject;
                    BMeshObject enhancedOpeningAnother = this.Document.SelectedObjects[1] as BMeshObject;
                    if ((enhancedOpening == null && enhancedOpeningAnother == null) || !(this.SolidProps?.SolidTree?.Root is CsgNodeBox))
                        return false;
                }
                customTasks.Add(new CustomTask(Torvolio.CaltaRa.Resources.Strings.mnuAddMutatorObject, new EventHandler(this.onQuickOpening), Shortcut.None));
                return true;
            }
            customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuSaveSolidConstruction"), new EventHandler(this.onQuickEditMenuItem), Shortcut.None));
            customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuConstruction2Subtraction"), new EventHandler(this.onConstruction2Subtraction), Shortcut.None));
            SolidConstructionProperties props = this.property_SolidConstructionProperties;
            if (props != null && props.SolidTree.Root.IsLeaf && props.SolidTree.Root is CsgNodeSweep)
                customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuInvertPolyDirection"), new EventHandler(this.onInvertPolyDirection), Shortcut.None));
            return true;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Saves the solid properties through the writer chosen in a save dialog for the custom
        /// solid construction file type, starting in its default folder. Nothing happens when the
        /// type is not registered, the dialog is not confirmed with OK, or the chosen writer is not
        /// an ISolidConstructionWriter.
        /// </summary>
        private void onQuickEditMenuItem(object sender, EventArgs e)
        {

            IORegister solidRegister = IOManager.IORegistry[AECManager.CustomSolidConstructionFileTypeID];
            if (solidRegister == null)
                return;
            CySaveFileDialog solidDlg = new CySaveFileDialog(AECManager.CustomSolidConstructionFileTypeID, solidRegister.Writers);
            solidDlg.InitialFolder = new FileSystemFolder(solidRegister.DefaultPaths.GetDefaultPath());
            if (DialogResult.OK == solidDlg.ShowDialog(CyCore.Application.MDIWindow))
            {
                ISolidConstructionWriter cWriter = solidDlg.ChosenWriter as ISolidConstructionWriter;
                if (cWriter != null)
                    cWriter.Write(this.SolidProps, solidDlg.ChosenFile);
            }

        }
        /// <summary>
        /// Replaces this element with a BaseSolidSubtraction built from it on the same foil,
        /// without undo entries; a missing document or foil stops it. The subtraction's solid is
        /// built before insertion, and its transformation is copied from this element after
        /// insertion.
        /// </summary>
        private void onConstruction2Subtraction(object sender, EventArgs e)
        {
            Document doc = this.objectDocument;
            BFoil foil = this.objectFoil;
            if (doc == null || foil == null)
                return;
            BaseSolidSubtraction sub = new BaseSolidSubtraction(doc, this);
            this.objectDocument.Remove(this, Document.UndoMode.NoUndo);
            sub.ConstructSolidGeometry();
            this.objectDocument.Insert(sub, foil, Document.UndoMode.NoUndo);
            sub.Transformation.CopyValuesFrom(this.transformation);

        }
        /// <summary>
        /// Reverses the point order of a single sweep node's path when that path is a Poly3. The
        /// rebuild sits between InitializeUpdate and FinalizeUpdate, which receives the flag
        /// InitializeUpdate returned.
        /// </summary>
        private void onInvertPolyDirection(object sender, EventArgs e)
        {
            SolidConstructionProperties props = this.property_SolidConstructionProperties;
            if (props == null)
                return;
            if (!props.SolidTree.Root.IsLeaf)
                return;

            CsgNodeSweep sweepNode = props.SolidTree.Root as CsgNodeSweep;
            if (sweepNode != null)
            {
                Poly3 poly3 = sweepNode.Path as Poly3;
                if (poly3 != null)
                {
                    bool visuCreated = this.InitializeUpdate();
                    poly3.Revert();
                    this.ConstructSolidGeometry();
                    this.FinalizeUpdate(visuCreated);
                }
            }
        }
        /// <summary>
        /// Writes a new opening scene file from this box's outline: the outline is moved into the
        /// opening's local space, its x/z bounding box becomes a closed rectangular contour, and
        /// that contour goes into the opening-element chunk of a clone of the opening's scene node,
        /// which is then written to the opening's file. Nothing is done unless exactly two objects
        /// are selected.
        /// </summary>
        private void onQuickOpening(object sender, EventArgs e)
        {
            if (this.Document.SelectedObjects.Count == 2)
            {
                BaseOpening opening = this.Document.SelectedObjects[0] as BaseOpening;
                BaseOpening another = this.Document.SelectedObjects[1] as BaseOpening;
                BMeshObject enhancedOpening = this.Document.SelectedObjects[0] as BMeshObject;
                BMeshObject enhancedOpeningAnother = this.Document.SelectedObjects[1] as BMeshObject;
                if (opening == null && another == null && enhancedOpening == null && enhancedOpeningAnother == null)
                    return;
                // Either selection slot may hold an opening; a non-null second entry is moved into
                // the first variable of its kind, so later code only reads opening and
                // enhancedOpening.
                if (opening is null && another is not null) opening = another;
                if (enhancedOpening is null && enhancedOpeningAnother is not null) enhancedOpening = enhancedOpeningAnother;
                // The outline comes from GeometricData: a rectangle becomes its polygon and a
                // polygon is copied; any other result, including null, stops the method.
                Poly3 gPoly;
                //get the object's geometric data
                Rect3 geoRect3 = this.GeometricData as Rect3;
                if (geoRect3 != null)
                    gPoly = geoRect3.CreatePolygon();
                else
                {
                    Poly3 geoPoly = this.GeometricData as Poly3;
                    if (geoPoly != null)
                        gPoly = new Poly3(geoPoly);
                    else
                        return;
                }

                // Only a box root continues; other roots return before any file is touched.
                if (this.SolidProps.SolidTree.Root is not CsgNodeBox)
                    return;


                // the transformed poly isn't copied to the geo data, so transform the poly to local, then it will have the correct coords
                gPoly.Transform(opening != null? opening.Transformation.Matrix.Inverse() : enhancedOpening.Transformation.Matrix.Inverse());

                // A mesh object's file name is resolved against the default scene path, while a
                // BaseOpening's object file is used as stored. The scene node and file name come
                // from the mesh object when one is selected, and the inverse transformation above
                // comes from the BaseOpening when one is selected.
                string scFilename = enhancedOpening != null ? IOManager.IORegistry[PrilaZo.IO.CyFileType.Scene].DefaultPaths.GetAbsolutePath(enhancedOpening.Filename) : opening.OpeningObjectProps.ObjectFile;

                BaseOpeningElementContour newOpeningOutline = null;

                //create a new opening node (if possible, based upon the existing one) and replace the loaded one
                BBox3 gBBox = gPoly.GetBBox();
                Poly2 gPoly2 = new Poly2();
                gPoly2.Points.Add(new Vector2(gBBox.min.x, gBBox.max.z));
                gPoly2.Points.Add(new Vector2(gBBox.max.x, gBBox.max.z));
                gPoly2.Points.Add(new Vector2(gBBox.max.x, gBBox.min.z));
                gPoly2.Points.Add(new Vector2(gBBox.min.x, gBBox.min.z));
                gPoly2.Closed = true;

                SceneNode newNode;
                if (enhancedOpening != null)
                    newNode = (SceneNode)enhancedOpening.GetVisualizationObject();
                else
                    newNode = (SceneNode)opening.GetVisualizationObject();
                // The clone, not the opening's own node, is edited; its translation and rotation
                // are reset before the chunk work.
                newNode = (SceneNode)newNode.Clone(true, true);
                newNode.TransformControl.ResetTranslate();
                newNode.TransformControl.ResetRotation();
                // Reads the existing opening-element contour from the first chunk with that ID
                // that can be read; a read failure is logged as a warning and the search goes on
                // with the next chunk. When none is read a new contour is made.
                foreach (FileChunk nc in newNode.NonVisualChunks)
                {
                    if (nc.ChunkID == CyHLF.CYG_CHUNK_ID_OPENING_ELEMENT)
                    {
                        try
                        {
                            newOpeningOutline = BaseOpening.ReadOpeningElementChunk(nc);
                            break;
                        }
                        catch (Exception ex2)
                        {
                            Logging.Log(null, "ReadOpeningElementChunkFromSceneNode", ex2.ToString(), LoggingType.Warning);
                        }
                    }
                }
                if (newOpeningOutline == null)
                    newOpeningOutline = new BaseOpeningElementContour();
                // The contour is cleared and given the new rectangle and origin; ParentOrigSize
                // records the world extents of the cloned node.
                newOpeningOutline.Clear();
                newOpeningOutline.Origin.CopyValuesFrom(new Vector2(gPoly2.Points[0]));
                newOpeningOutline.AddPoly(gPoly2);
                newOpeningOutline.ParentOrigSize = newNode.GetWorldExtends();
                FileChunk nfc = BaseOpening.WriteOpeningElementChunk(newOpeningOutline);
                // The new chunk's data overwrites only the first chunk with the same ID, or the
                // chunk is appended when none exists.
                bool replaced = false;
                foreach (FileChunk nc in newNode.NonVisualChunks)
                {
                    if (nc.ChunkID == nfc.ChunkID)
                    {
                        nc.ChunkData = nfc.ChunkData;
                        replaced = true;
                        break;
                    }
                }
                if (!replaced)
                    newNode.NonVisualChunks.Add(nfc);
                // Transforms are applied to the geometry of the node before it is written to the
                // scene file.
                newNode.ApplyTransformToGeometry();
                SceneManager.WriteSceneNode(newNode, scFilename);
            }
        }

        #endregion

        #region Construction Help
        /// <summary>
        /// Draws the twelve edges of a tree node's box bounds as colored lines on the scene node:
        /// four at the top (max z), four at the bottom, and four vertical ones joining them. Nodes
        /// without solid info or with empty bounds draw nothing. The scene node is created first if
        /// missing, because ConnectPoints adds nothing when there is none.
        /// </summary>
        private void ShowTreeNodeSolidInfo(CsgTreeNode treeNode)
        {
            if (treeNode == null)
                return;
            if (this.visualizationObject == null)
                this.visualizationObject = this.GetVisualizationObject();
            CsgSolidInfo si = treeNode.SolidInfo;
            if (si == null || si.Bounds.Empty)
                return;

            Vector3 p1 = new(si.Bounds.BoxMin.x, si.Bounds.BoxMin.y, si.Bounds.BoxMax.z);
            Vector3 p2 = new(si.Bounds.BoxMin.x, si.Bounds.BoxMax.y, si.Bounds.BoxMax.z);
            Vector3 p3 = new(si.Bounds.BoxMax.x, si.Bounds.BoxMax.y, si.Bounds.BoxMax.z);
            Vector3 p4 = new(si.Bounds.BoxMax.x, si.Bounds.BoxMin.y, si.Bounds.BoxMax.z);
            Vector3 p5 = new(si.Bounds.BoxMin.x, si.Bounds.BoxMin.y, si.Bounds.BoxMin.z);
            Vector3 p6 = new(si.Bounds.BoxMin.x, si.Bounds.BoxMax.y, si.Bounds.BoxMin.z);
            Vector3 p7 = new(si.Bounds.BoxMax.x, si.Bounds.BoxMax.y, si.Bounds.BoxMin.z);
            Vector3 p8 = new(si.Bounds.BoxMax.x, si.Bounds.BoxMin.y, si.Bounds.BoxMin.z);
            this.ConnectPoints(p1, p2);
            this.ConnectPoints(p2, p3);
            this.ConnectPoints(p3, p4);
            this.ConnectPoints(p4, p1);
            this.ConnectPoints(p5, p6);
            this.ConnectPoints(p6, p7);
            this.ConnectPoints(p7, p8);
            this.ConnectPoints(p8, p5);
            this.ConnectPoints(p5, p1);
            this.ConnectPoints(p6, p2);
            this.ConnectPoints(p7, p3);
            this.ConnectPoints(p8, p4);
        }
        /// <summary>
        /// Copies both end points into a new colored line parented to the scene node and adds it to
        /// its 3D lines; a missing node or end point makes the call do nothing.
        /// </summary>
        private void ConnectPoints(Vector3 p1, Vector3 p2)
        {
            if (this.visualizationObject == null || p1 == null || p2 == null)
                return;
            ColoredLine3 line3 = new ColoredLine3();
            line3.Line.p1.CopyValuesFrom(p1);
            line3.Line.p2.CopyValuesFrom(p2);
            line3.ParentNode = visualizationObject;
            visualizationObject.Lines3D.Add(line3);
        }

        #endregion


        #region IReshapeable Implementation

        /// <summary>
        /// Only a single-node tree qualifies. Extrusion, rotation and sweep roots accept every
        /// reshape; other leaf roots accept only requests that include the Orten flag.
        /// </summary>
        public bool IsModifiableBy(ReshapeModifications modification)
        {
            SolidConstructionProperties props = this.property_SolidConstructionProperties;
            if (props == null)
                return false;
            if (!props.SolidTree.Root.IsLeaf)
                return false;
            if (props.SolidTree.Root is CsgNodeExtrusion || props.SolidTree.Root is CsgNodeRotation || props.SolidTree.Root is CsgNodeSweep)
                return true;
            if ((modification & ReshapeModifications.Orten) == ReshapeModifications.Orten)
                return true;
            return false;
        }
        public bool AlwaysReshape3D
        {
            get { return false; }
        }

        /// <summary>
        /// World-space geometry for reshaping a single-node tree: a copy of the sweep path, the
        /// extrusion or rotation profile as a Poly3, or a rectangle centred on the local origin
        /// with the node's width and depth for plane and solid roots. Each result is a new object
        /// transformed by the element matrix; composite trees and other node types give null.
        /// </summary>
        public IGeo3D GeometricData
        {
            get
            {
                SolidConstructionProperties props = this.property_SolidConstructionProperties;
                if (props == null)
                    return null;
                if (!props.SolidTree.Root.IsLeaf) return null;

                CsgNodeSweep cnSweep = props.SolidTree.Root as CsgNodeSweep;
                if (cnSweep != null)
                {
                    IGeo3D gSweep = (IGeo3D)((ICloneable)cnSweep.Path).Clone();
                    ((ITransformable)gSweep).Transform(this.transformation.Matrix);
                    return gSweep;
                }
                CsgNodeExtrusion cnExtru = props.SolidTree.Root as CsgNodeExtrusion;
                if (cnExtru != null)
                {
                    Poly3 pExtru = new Poly3(cnExtru.Poly);
                    pExtru.Transform(this.transformation.Matrix);
                    return pExtru;
                }
                CsgNodeRotation cnRotat = props.SolidTree.Root as CsgNodeRotation;
                if (cnRotat != null)
                {
                    Poly3 pRotat = new Poly3(cnRotat.Poly);
                    pRotat.Transform(this.transformation.Matrix);
                    return pRotat;
                }
                CsgNodePlane cnPlane = props.SolidTree.Root as CsgNodePlane;
                if (cnPlane != null)
                {
                    // The rectangle is placed on the node's plane through the inverse of the
                    // plane's inverse matrix, then into world space. Example: width 4 and depth 2
                    // start at corner (-2,-1,0) with size 4 by 2 before both transforms.
                    Rect3 fromRect = new Rect3(-0.5 * cnPlane.SolidWidth, -0.5 * cnPlane.SolidDepth, 0, cnPlane.SolidWidth, cnPlane.SolidDepth);
                    Matrix4 fromInverse = cnPlane.Plane.CreateInverseMatrix();
                    fromRect.Transform(fromInverse.Inverse());
                    fromRect.Transform(this.transformation.Matrix);
                    return fromRect;
                }
                CsgNodeSolid cnBox = props.SolidTree.Root as CsgNodeSolid;
                if (cnBox != null)
                {
                    Rect3 boxRect = new Rect3(-0.5 * cnBox.SolidWidth, -0.5 * cnBox.SolidDepth, 0, cnBox.SolidWidth, cnBox.SolidDepth);
                    boxRect.Transform(this.transformation.Matrix);
                    return boxRect;
                }
                return null;
            }
        }
        /// <summary>
        /// Plane for reshaping: none for composite trees and sweeps, the world plane of an
        /// extrusion or rotation profile, the stored plane of a plane node, and for other leaves a
        /// plane derived from the element transformation.
        /// </summary>
        public Plane ReshapePlane
        {
            get
            {
                SolidConstructionProperties props = this.property_SolidConstructionProperties;
                if (props == null)
                    return null;
                if (!props.SolidTree.Root.IsLeaf) return null;
                if (props.SolidTree.Root is CsgNodeSweep) return null;
                CsgNodeExtrusion cnExtru = props.SolidTree.Root as CsgNodeExtrusion;
                if (cnExtru != null)
                {
                    Poly3 pExtru = new Poly3(cnExtru.Poly);
                    pExtru.Transform(this.transformation.Matrix);
                    return pExtru.GetPolygonPlane();
                }
                CsgNodeRotation cnRotat = props.SolidTree.Root as CsgNodeRotation;
                if (cnRotat != null)
                {
                    Poly3 pRotat = new Poly3(cnRotat.Poly);
                    pRotat.Transform(this.transformation.Matrix);
                    return pRotat.GetPolygonPlane();
                }
                CsgNodePlane cnPlane = props.SolidTree.Root as CsgNodePlane;
                if (cnPlane != null)
                    return cnPlane.Plane;
                // return principal plane for box
                Vector3 transl = new Vector3();
                Vector3 rotat = new Vector3();
                Vector3 shear = new Vector3();
                Vector3 scale = new Vector3();
                Matrix4.Decompose(this.transformation.Matrix, scale, transl, rotat, shear);
                if (rotat.NearEqual(Vector3.zeroVector)) return Plane.planeXY;
                Vector3 normVec = new Vector3(Vector3.unitZ);
                if (!Util.NearZero(rotat.x))
                    normVec.Rotate(Vector3.zeroVector, Vector3.unitX, rotat.x);
                if (!Util.NearZero(rotat.y))
                    normVec.Rotate(Vector3.zeroVector, Vector3.unitY, rotat.y);
                if (!Util.NearZero(rotat.z))
                    normVec.Rotate(Vector3.zeroVector, Vector3.unitZ, rotat.z);
                return new Plane(normVec, transl);
            }
        }
        /// <summary>
        /// Fixed answers: no numeric reshape, reshaping only in the top view, and no resizing at
        /// once.
        /// </summary>
        public bool IsReshapeableNumeric
        {
            get { return false; }
        }
        public AllowedReshapeViews AllowedViews
        {
            get { return AllowedReshapeViews.TopView; }
        }
        public bool ResizeAtOnce
        {
            get { return false; }
        }

        #endregion

        #region ICyMirrorableObject

        /// <summary>
        /// The setter changes only the flag; the solid and scene node follow it at the next
        /// ConstructSolidGeometry and GetVisualizationObject.
        /// </summary>
        public bool IsMirrored
        {
            get
            {
                return this.isMirrored;
            }
            set
            {
                this.isMirrored = value;
            }
        }

        #endregion

        #region Material & Handling

        /// <summary>
        /// Same rebuild sequence as the tree-derived constructors, starting from an emptied
        /// visualization list; nothing happens without solid properties.
        /// </summary>
        public void CreateVisuMaterials()
        {
            SolidConstructionProperties props = this.SolidProps;
            if (props != null)
            {
                this.visualizationMaterials.Clear();
                props.Materials.CloneOrInstantiateVisuMaterials();
                props.Materials.ResetVisuMaterialIndices();
                props.Materials.UpdateVisuMaterials(this.visualizationMaterials);
            }
        }

        #endregion

        #region IVolumeProvider / IAreaProvider Implementation

        /// <summary>
        /// Builds the solid when the list is empty, then fills the face polygon cache from all
        /// solids once; because ConstructSolidGeometry empties the cache, it refills after each
        /// rebuild. A build that yields no solid leaves the cache empty.
        /// </summary>
        private void EnsureSolidFacePolys()
        {
            if (this.solids == null || this.solids.Count == 0)
                this.ConstructSolidGeometry();
            if (this.solids != null && this.solidFacePolys.Count == 0)
            {
                foreach (Solid solid in this.solids)
                    this.solidFacePolys.AddRange(solid.FacesPolys());
            }
        }

        /// <summary>
        /// Called for its side effect of building the solid; the volume is that of the first solid
        /// only, and 0 when there is none.
        /// </summary>
        public double GetVolume(params object[] options)
        {
            this.EnsureSolidFacePolys();
            if (this.solids != null && this.solids.Count > 0)
                return this.solids[0].Volume();
            return 0;
        }

        /// <summary>
        /// Like GetVolume, builds the solid if needed and reports only the first solid; null when
        /// there is none.
        /// </summary>
        public VolumeResult GetVolumeResult(params object[] options)
        {
            this.EnsureSolidFacePolys();
            if (this.solids != null && this.solids.Count > 0)
                return FormulaCreator.CreateVolumeResult(this.solids[0]);
            return null;
        }

        /// <summary>
        /// Area from GetAreaResult, or 0 when that is null.
        /// </summary>
        public double GetArea(params object[] options)
        {
            AreaResult areaResult = this.GetAreaResult(options);
            if (areaResult != null)
                return areaResult.Area;
            return 0;
        }

        /// <summary>
        /// Unlike the volume, the area is taken over the cached face polygons of all solids.
        /// </summary>
        public AreaResult GetAreaResult(params object[] options)
        {
            this.EnsureSolidFacePolys();
            return FormulaCreator.CreateAreaResult(this.solidFacePolys);
        }

        #endregion

        #region ICyStretchable Members

        /// <summary>
        /// Reflects the element's translation with a line built from center and the right-hand
        /// perpendicular of the axis's 2D part, then gives the element a z rotation of 2π minus the
        /// old z angle at that mirrored position. Example: an old z angle of π/2 becomes 3π/2.
        /// Texture transforms are mirrored in a plane with normal along x through the z unit point.
        /// </summary>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            Vector3 trans = new Vector3();
            Vector3 rot = new Vector3();
            Vector3 shear = new Vector3();
            Vector3 scale = new Vector3();
            Matrix4.Decompose(transformation.Matrix, scale, trans, rot, shear);

            Line3 line = new Line3(center, new Vector3(new Vector2(axis).PerpendicularedRight()), 1);
            //Mirror the center
            Vector3 pos = new Vector3(trans);
            pos.Mirror(line, true);
            Matrix4 localM = new Matrix4();
            localM.InitRotated(
                0,
                0,
                (Math.PI * 2) - rot.z);

            localM.PostTranslate(pos);

            // The inverse matrix first undoes the current element matrix on both the element and
            // the root node, so the second call sets the new pose; each call passes
            // createUndoEntry on.
            this.Transform(this.transformation.Matrix.Inverse(), createUndoEntry);
            this.Transform(localM, createUndoEntry);

            foreach (Transform3D texTransform in this.SolidProps.TextureTransformList)
                texTransform.Mirror(new Plane(Vector3.unitX, Vector3.unitZ));
        }

        /// <summary>
        /// Stamps the current class version before the base writes, so the stored version matches
        /// the isMirrored entry added after it.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            this.ObjectVersion = classVersion;
            base.GetObjectData(info, context);
            info.AddValue("isMirrored", this.isMirrored);
        }

        /// <summary>
        /// A plane mirror flips orientation, so the flag toggles; mirroring twice brings it back to
        /// its old value.
        /// </summary>
        public override void Mirror(Plane plane, bool createUndoEntry)
        {
            base.Mirror(plane, createUndoEntry);
            this.isMirrored = !this.isMirrored;
        }

        #endregion

        #region ISnapable Members

        /// <summary>
        /// Snapping is effectively off for this element: any partner passes CheckValid, but
        /// SnapOptions is NoSnap and no restricted directions or snap type filter are given.
        /// </summary>
        public bool CheckValid(ISnapable otherSnabObject)
        {
            return true;
        }

        public virtual SnapOptions SnapOptions
        {
            get { return SnapOptions.NoSnap; }
        }

        public Vector3List RestrictedDirs
        {
            get { return null; }
        }

        /// <summary>
        /// In 2D views the snap geometry is the bounding rectangle of the element's 2D outline as a
        /// Poly3; other views get null.
        /// </summary>
        public IGeo3D GetSnapGeo(ViewMan viewMan)
        {
            if (viewMan is ViewMan2D)
            {
                Poly3 p = new Poly3(new Poly2(this.GetPoly2D((ViewMan2D)viewMan)).GetBBox().CreatePolygon());
                return p;
            }
            return null;
        }

        public List<Type> IncludeSnapTypes
        {
            get { return null; }
        }

        public bool IgnoreSnapRadius
        {
            get { return false; }
        }

        #endregion
    }
}
