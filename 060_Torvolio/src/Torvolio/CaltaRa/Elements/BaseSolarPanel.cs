using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Drawing;
using System.IO;
using System.Text;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Represents a standard PV solar panel that is defined by a simple CYG file-object. 
    /// </summary>
    [Serializable]
    public class BaseSolarPanel : BaseRoofPanel
    {
        /// <summary>
        /// The width, height and depth of the .cyg file-object (see class SceneNode).
        /// </summary>
        protected Vector3 objectSize;
        /// <summary>
        /// The latest CYG-file name.
        /// </summary>
        protected string latestObjectFile;

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="doc">The application document.</param>
        /// <param name="insertionParent">The parent AEC element.</param>
        /// <param name="transformation">The transformation matrix.</param>
        /// <param name="referenceNormal">The reference normal.</param>
        /// <param name="propsList">The list of property.</param>
        /// <param name="previewObject">Specifies if its a preview-object.</param>
        public BaseSolarPanel(Document doc, AECElement insertionParent, Transform3D transformation, Vector3 referenceNormal,
            IList propsList, bool previewObject)
            : base(doc, null, transformation, referenceNormal)
        {
            // Only property sets whose base type is exactly BaseSolarPanel with sub-type 0 are
            // taken; any other entry in the list, or a null, is skipped, so an empty list leaves
            // objectProps without solar panel properties and UpdateSolarPanel then returns early.
            Type tmpType = typeof(BaseSolarPanel);

            foreach (object props in propsList) {
                BaseProperties properties = props as BaseProperties;

                // A preview object shares the caller's property instances so edits show live; a
                // real panel gets clones so it never writes into the caller's list.
                if (properties != null && properties.BaseObjectType == tmpType &&
                    properties.BaseObjectSubType == 0) {
                    // make a clone of the object data
                    objectProps.Add(previewObject ? properties : (BaseProperties) properties.Clone());
                }
            }

            // The parent is set only for the first update, so the crease lookup and depth offsets
            // can read the roof, and is cleared again afterwards; the element is not left attached
            // to that parent by this constructor.
            SetInsertionParent(insertionParent);

            OnParentChanged();
            UpdateSolarPanel(true, true, false);

            SetInsertionParent(null);
        }

        /// <summary>
        /// Copy Ctor.
        /// </summary>
        /// <param name="source">The source object.</param>
        public BaseSolarPanel(BaseSolarPanel source)
            : base(source)
        {
            // The copy gets its own scene node, tagged with this object's GUID, so picking in the
            // view resolves to the copy and disposing one panel cannot tear down the other's
            // geometry.
            if (source.visualizationObject != null) {
                // copy the visualization object
                visualizationObject = source.visualizationObject.Clone(true, false);
                visualizationObject.GUID = ObjectGuid;
                visualizationObject.Selectable = true;
                visualizationObject.LockDispose = true;
            }
            else {
                visualizationObject = null;
            }

            // Materials are taken again from the cloned node rather than shared with the source,
            // so material lists of source and copy stay independent.
            ClearVisualizationMaterials();
            if (visualizationObject != null)
                visualizationObject.ExtractMaterials(visualizationMaterials);

            // The size is cloned because Vector3 is a reference type; sharing it would let a
            // reload on one panel rescale the other.
            if (source.objectSize != null)
                objectSize = (Vector3) source.objectSize.Clone();
            else
                objectSize = null;

            // Keeping the file name lets the copy decide later whether a reload is the same file
            // and its materials can be reused.
            latestObjectFile = source.latestObjectFile;
        }

        /// <summary>
        /// Deserialization Ctor.
        /// </summary>
        /// <param name="info">The serialization info.</param>
        /// <param name="context">The streaming context.</param>
        protected BaseSolarPanel(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        #region Properties
        /// <summary>
        /// Gets the object properties of the roof panel.
        /// </summary>
        public override BaseRoofPanelProperties RoofPanelProps
        {
            get
            {
                return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseRoofPanelProperties;
            }
        }

        /// <summary>
        /// Gets the object properties of the solar panel.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.General)]
        public BaseSolarPanelProperties SolarPanelProps {
            get {
                return objectProps.GetTypedObject(typeof(BaseSolarPanelProperties)) as BaseSolarPanelProperties;
            }
        }

        /// <summary>
        /// Gets the representation properties of the roof panel.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.Representation)]
        public override RoofPanelRepresentationProperties RepresentationProps
        {
            get
            {
                return objectProps.GetTypedObject(typeof(RoofPanelRepresentationProperties)) as RoofPanelRepresentationProperties;
            }
        }

        /// <summary>
        /// The width, height and depth of the .cyg file-object.
        /// </summary>
        public Vector3 ObjectSize {
            get {
                return objectSize;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Called after the objects has applied new data to update the object according to the new data.
        /// </summary>
        /// <param name="eventArgs">The event arguments.</param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            // With no reason given, the worst case is assumed: reload the file and rebuild the
            // solid.
            if (eventArgs == null || eventArgs.EventArgs == null) {
                UpdateSolarPanel(true, true, false);
                return;
            }

            switch (eventArgs.EventArgs.Reason) {
                // A change of property set switches sizes and offsets but not the file, so only
                // the solid is rebuilt; a parameter change may name a new file and therefore
                // reloads it.
                case DialogChangeReason.PropSetType:
                    UpdateSolarPanel(false, true, false);
                    break;
                case DialogChangeReason.ParameterChanged:
                    UpdateSolarPanel(true, true, false);
                    break;
            }
        }

        /// <summary>
        /// Inserts a 3D graphical representation of the object into the scene.
        /// </summary>
        /// <param name="viewMan">The view manager.</param>
        public override void Insert3DRep(ViewMan3D viewMan)
        {   
            if (IsInvisibleByMutator())
                return;

            ISceneNode node = GetVisualizationObject();

            // A node with empty bounds, for example after a failed or missing file load, is not
            // inserted so the view gets nothing to draw or pick.
            if (node == null || node.WorldBounds.Empty)
                return;

            node.Selected = objectSelected;
            node.Highlighted = objectHighlighted;

            viewMan.InsertVisualizationObject(this, node);
        }

        /// <summary>
        /// Gets the object's tool tip info.
        /// </summary>
        /// <returns>The ToolTipInfo object.</returns>
        public override ObjectToolTipInfo GetToolTipInfo()
        {
            ObjectToolTipInfo toolTipInfo = null;

            // check if we can get the tool tip info from object file
            if (visualizationObject != null && visualizationObject.NonVisualChunks != null) {
                // Only the info chunk is used; if several exist, the last one that decodes wins,
                // and an empty result falls back to the base tool tip.
                foreach (FileChunk chunk in visualizationObject.NonVisualChunks) {
                    if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_INFO) {
                        CygFileInfo info = CygFile.DecodeInfoChunk(chunk);

                        if (info != null) {
                            toolTipInfo = new ObjectToolTipInfo();

                            toolTipInfo.ToolTipTitle = info.ToolTipTitle;
                            toolTipInfo.ToolTipText = info.ToolTipText;

                            if (info.ToolTipImage != null) {
                                // The image is cloned before the info is disposed, since disposing
                                // the info may release its image.
                                toolTipInfo.ToolTipImage = (Image) info.ToolTipImage.Clone(); // copy the image
                            }

                            info.Dispose();
                        }
                    }
                }
            }

            // get tool tip info from default method
            if (toolTipInfo == null || toolTipInfo.IsEmpty)
                toolTipInfo = base.GetToolTipInfo();

            return toolTipInfo;
        }

        /// <summary>
        /// Retrieves a internal cursor representing the mutation of IMutateble to be called at a
        /// specific position during the evaluation of a mutation.
        /// </summary>
        /// <param name="modification">The modification to that the cursor applies.</param>
        /// <param name="tool">The tool that raised this evaluation.</param>
        /// <param name="refPoint">The reference point that was used for to evaluate this cursor.</param>
        /// <returns>The internal cursor if the mutator of this mutable can evaluate the cursor or
        /// null if no one can be evaluated.</returns>
        public override Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
        {
            return new CursorBaseObject(tool, this, refPoint);
        }
        #endregion

        #region Modification and Update
        /// <summary>
        /// Initializes Updating undo-operation for this object. 
        /// </summary>
        protected override void InitializeUpdateUndo()
        {
            // The root rather than this panel is recorded, because undo restores whole element
            // trees and a panel alone would lose its link to the roof.
            if (objectDocument != null && objectDocument.DocUndoManager != null) {
                // get the total root of all elements
                AECElement root = GetRoot();

                // open the undo entry and add the element. Undo manager relies only on the root eh element.
                objectDocument.DocUndoManager.OpenEntry(UndoManager.UndoType.ModifyObject, GetTypeName(TypeNameCase.Normal));
                objectDocument.DocUndoManager.AddElement(root);
            }
        }

        /// <summary>
        /// Adjusts the moved properties of the object.
        /// </summary>
        /// <param name="translation">The translational vector.</param>
        /// <param name="createUndoEntry">If set to <c>true</c> create an undo entry otherwise not.</param>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // A move can carry the panel onto another roof area; the crease check then re-reads
            // the normal and rebuilds, or just shifts the panel if only the position changed.
            base.Move(translation, createUndoEntry);

            // We must call 'ValidateRoofCrease' to check if the parent element still exists after
            // applying the transformation from base class.
            ValidateRoofCrease();
        }

        /// <summary>
        /// Adjusts the rotated properties of the object.
        /// </summary>
        /// <param name="center">The rotation center.</param>
        /// <param name="axis">The rotation axis.</param>
        /// <param name="angle">The rotation angle in radians.</param>
        /// <param name="createUndoEntry">If set to <c>true</c> create an undo entry otherwise not.</param>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            // We must call 'ValidateRoofCrease' to check if the parent element still exists after
            // applying the transformation from base class.
            ValidateRoofCrease();
        }

        /// <summary>
        /// Adjusts the mirrored properties of the object.
        /// </summary>
        /// <param name="center">The mirror mid-point.</param>
        /// <param name="axis">The mirror normal.</param>
        /// <param name="createUndoEntry">If set to <c>true</c> create an undo entry otherwise not.</param>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            base.Mirror(center, axis, createUndoEntry);

            // We must call 'ValidateRoofCrease' to check if the parent element still exists after
            // applying the transformation from base class.
            ValidateRoofCrease();
        }

        /// <summary>
        /// Adjusts the mirrored properties of the object.
        /// </summary>
        /// <param name="plane">The mirror plane.</param>
        /// <param name="createUndoEntry">If set to <c>true</c> create an undo entry otherwise not.</param>
        public override void Mirror(Plane plane, bool createUndoEntry)
        {
            base.Mirror(plane, createUndoEntry);

            // We must call 'ValidateRoofCrease' to check if the parent element still exists after
            // applying the transformation from base class.
            ValidateRoofCrease();
        }

        /// <summary>
        /// Adjusts the transformed properties of the object.
        /// </summary>
        /// <param name="matrix">The transformation matrix.</param>
        /// <param name="createUndoEntry">If set to <c>true</c> create an undo entry otherwise not.</param>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            base.Transform(matrix, createUndoEntry);

            // We must call 'ValidateRoofCrease' to check if the parent element still exists after
            // applying the transformation from base class.
            ValidateRoofCrease();
        }
        #endregion

        #region Clone
        /// <summary>
        /// Clones this object for general purpose.
        /// </summary>
        /// <returns>The cloned object.</returns>
        public override object Clone()
        {
            // A general clone is a new element, so it needs a fresh GUID, and its scene node is
            // retagged to match for picking.
            BaseSolarPanel clone = new BaseSolarPanel(this);

            // create info
            clone.objectGuid = Guid.NewGuid();
            if(clone.visualizationObject != null)
                clone.visualizationObject.GUID = clone.objectGuid;
            
            return clone;
        }

        /// <summary>
        /// Clones this object for the undo manager.
        /// </summary>
        /// <returns>The cloned object.</returns>
        public override object CloneUndo()
        {
            // no need to create a new GUID here
            return new BaseSolarPanel(this);
        }
        #endregion

        /// <summary>
        /// Gets the object type name.
        /// </summary>
        /// <param name="nameCase">The letter case of the name.</param>
        /// <returns>The object type name.</returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase) {
                case TypeNameCase.Normal:
                    return ResourceHelper.GetString("strSolarPanelSingular");

                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strSolarPanelPlural");

                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strSolarPanelGenitive");

                default:
                    return base.GetTypeName(nameCase);
            }
        }

        /// <summary>
        /// Prepares the dialog tree of the specified page.
        /// </summary>
        /// <param name="args">The page dialog arguments.</param>
        /// <returns>
        /// A list of editable objects that may be modified by the page dialog. The objects must be clones!
        /// </returns>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            if (args == null)
                return null;

            IList editElements = AddDialogPages(args);
            // Preview events are switched off while the dialog is open, so edits are applied only
            // through OnAppliedData.
            args.PageDialog.PreviewEventHandling = PageEventHandlingType.Off;

            return editElements;
        }

        /// <summary>
        /// Creates the visualization object for preview.
        /// </summary>
        /// <returns>The visualization object for preview.</returns>
        public override ISceneNode CreateVisualizationObject()
        {
            UpdateSolarPanel(true, true, false);

            return GetVisualizationObject();
        }

        /// <summary>
        /// Gets the visualization object.
        /// </summary>
        /// <returns>The visualization object.</returns>
        public override ISceneNode GetVisualizationObject()
        {
            return visualizationObject;
        }

        /// <summary>
        /// Constructs the solid geometry of the object. This method must be override in derived class
        /// for implementing the construction of the solid.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            base.ConstructSolidGeometry();

            UpdateSolarPanelTransformation();
        }

        /// <summary>
        /// Gets or sets the width of the object.
        /// </summary>
        public override double Width {
            get {
                return SolarPanelProps.Width;
            }
            set {
                SolarPanelProps.Width = value;
            }
        }

        /// <summary>
        /// Gets or sets the height of the object.
        /// </summary>
        public override double Height {
            get {
                return SolarPanelProps.Height;
            }
            set {
                SolarPanelProps.Height = value;
            }
        }

        /// <summary>
        /// Gets or sets the depth of the object.
        /// </summary>
        public override double Depth {
            get {
                return SolarPanelProps.Depth;
            }
            set {
                SolarPanelProps.Depth = value;
            }
        }

        /// <summary>
        /// Called when the property ReconstuctedSolidGeometry of the object is triggered to
        /// set to 'true'. This can be used to refresh the graphical representation or
        /// derivations of the solid geometry.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            // This runs once per reconstruction; the flag is set by the base call at the end,
            // which keeps repeated triggers from reloading the file.
            if (reconstructedSolidGeometry)
                return;

            // NOTE: Very important to do this here, cause in moment of serialization
            //       the parent had no values.
            OnParentChanged();

            // update solar panel but do not constuct opening solid here because the
            // parent-element can change after the complete deserialization-process,
            // when object is a part of a cluster.
            UpdateSolarPanel(true, false, true);

            base.OnReconstructSolidGeometry();
        }

        /// <summary>
        /// Notifies the object that the its parent element has changed in the tree.
        /// </summary>
        public override void OnParentChanged()
        {
            base.OnParentChanged();

            if (autoValidateRoofCrease)
                ValidateRoofCrease();
        }

        #region Tree
        /// <summary>
        /// Validates the parent object.
        /// </summary>
        /// <returns>A value indicating whether the tree is changed or not.</returns>
        protected override bool ValidateParent()
        {
            // The new parent is whatever roof or dormer lies under the panel's own position on its
            // foil; when nothing is found the panel keeps its current parent.
            IAECElement parent = Parent;
            Vector3 pos = transformation.ExtractTranslate();
            AECRoofElement newParent = null;
            CyCore.ObjectDetectionArgs odArgs = new ObjectDetectionArgs();

            odArgs.IncludeTypes.Add(typeof(BaseRoof));
            odArgs.IncludeTypes.Add(typeof(BaseDormer));
            odArgs.ActiveFoil = objectFoil;

            IViewMapGeo mapGeo = CyCore.Application.ActiveViewMap as IViewMapGeo;

            if (mapGeo != null) {
                newParent = mapGeo.ObjectUnderCursor(pos, odArgs) as AECRoofElement;
            }

            // reparent?
            if (!ReferenceEquals(parent, newParent) && newParent != null) {
                newParent.AddChildElement(this, false);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Called after the TransformedTree method has been called. This method has only to be
        /// implemented, if the element can act as a parent element.
        /// </summary>
        public override void TransformedTree()
        {
            // Removing and re-inserting the tree drops the selection state, so it is captured
            // first and restored after the rebuild on the old foil.
            bool isSelected = this.IsSelected;
            CyCore.BFoil oldFoil = this.Foil;

            Tree.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

            object data = Tree.GetUpdateData(TreeMutationReason.Transformed);
            Tree.RebuildTree(data);

            Tree.InsertTreeToDocument(TreeArgs.defaultTreeArgs, oldFoil);

            if (isSelected)
                this.IsSelected = true;
        }

        /// <summary>
        /// Initializes the delegates of the tree.
        /// </summary>
        /// <param name="reason">The mutation reason.</param>
        public override void InitDelegates(TreeMutationReason reason)
        {
            // Without a roof parent only the base delegates are set.
            AECRoofElement parentElem = Parent as AECRoofElement;

            if (parentElem == null) {
                base.InitDelegates(reason);
                return;
            }

            // Transform mutations keep the base delegates; all other reasons route updates and
            // rebuilds through the roof parent so the roof drives the panel.
            if (reason == TreeMutationReason.Transformed) {
                base.InitDelegates(reason);
                return;
            }

            Tree.SetUndoEntryDelegate = this;
            Tree.SetUpdateDelegates = parentElem;
            Tree.SetRebuildDelegates = parentElem;
            Tree.SetTransformedTreeDelegate = this;
            Tree.SetGetUpdateDataDelegate = this;
        }

        /// <summary>
        /// Determines whether this Element is handled by the AECMutationManager in the case of intersections or not.
        /// </summary>
        /// <returns>A value indicating whether this Element is handled by the AECMutationManager in the
        /// case of intersections or not.</returns>
        public override bool IsHandledByAECManagerIntersection()
        {
            return true;
        }
        #endregion

        #region Update Solar Panel
        /// <summary>
        /// Updates the solar panel according the its properties.
        /// </summary>
        /// <param name="reloadObjectFile">Specifies wehter to reload the CYG file or not.</param>
        /// <param name="constructSolidGeometry">Specifies wether to construct the solid geometry or not.</param>
        /// <param name="onReconstructSolidGeometry">Indicates wether this method was called by OnReconstructSolidGeometry.</param>
        public void UpdateSolarPanel(bool reloadObjectFile, bool constructSolidGeometry, bool onReconstructSolidGeometry)
        {
            // Without solar panel properties nothing is done, not even a transform update.
            BaseSolarPanelProperties currentProps = SolarPanelProps;

            if (currentProps == null)
                return;

            string filePath = null;
            // reload the .cyg object-file if filepath differs?
            if (reloadObjectFile) {
                // A missing or empty path is not an error: the old scene node and size are kept
                // and only the geometry is refreshed.
                filePath = currentProps.ObjectFile;

                // file exists?
                if (string.IsNullOrEmpty(filePath) || !File.Exists(filePath))
                    reloadObjectFile = false;
            }

            // reload cyg-file
            if (reloadObjectFile) {
                // copy visualization materials if material-count and ids will be equal
                bool copyMaterials = true;
                // Materials can be reused only when the same file is reloaded; the name comparison
                // ignores case, as Windows paths do.
                if (string.IsNullOrEmpty(latestObjectFile) || 
                    string.Compare(latestObjectFile, filePath, true) != 0)
                {
                    copyMaterials = false;
                }

                // After deserialization the stored materials belong to this file and must be kept,
                // even though latestObjectFile may still be empty at that point.
                if (onReconstructSolidGeometry) // copy materials after deserialization?
                    copyMaterials = true;

                // The old node is disposed before loading; its materials are disposed too only
                // when they will not be reused.
                if (visualizationObject != null)
                    DisposeVisualizationObject(!copyMaterials);

                // create the visualization object and initialize it
                visualizationObject = SceneManager.LoadSceneNode(filePath);
                // Centering puts the model's middle at the origin, which the scaling and the
                // half-depth offset in UpdateSolarPanelTransformation rely on.
                visualizationObject.HardCenterObject();
                visualizationObject.GUID = ObjectGuid;
                visualizationObject.Selectable = true;
                visualizationObject.LockDispose = true;

                // update the latest object file
                latestObjectFile = filePath;

                // try to read the roof panel contour
                panelContour = BaseRoofPanel.ReadRoofPanelChunkFromSceneNode(visualizationObject);

                // try to read the 2D symbol
                PersistentSymbol symbol = SymbolLoader.ReadSymbolChunkFromSceneNode(visualizationObject);

                // A file without a symbol chunk leaves the previous 2D symbol in place.
                if (symbol != null)
                    panelSymbol = symbol.V2DObjects;

                // get the object extends
                objectSize = visualizationObject.GetWorldExtends();

                // The size is measured once at load time, before any scaling, so it is the model's
                // own size used as the divisor for scaling.
                if (!copyMaterials) {
                    // clear visualization materials and extract new ones
                    ClearVisualizationMaterials();
                    visualizationObject.ExtractMaterials(visualizationMaterials);
                }
                else {   
                    // reassigning materials instead of extracting new ones
                    // as a result from serialization, has no new material on
                    // board, because material pattern (type 2) are saved as 
                    // each as an own material.
                    visualizationObject.ReassignMaterials(visualizationMaterials);
                }

                // update the object file info
                currentProps.UpdateObjectFileInfoFromSceneNode(visualizationObject);
            }

            // A full solid build ends in UpdateSolarPanelTransformation through
            // ConstructSolidGeometry, so both paths leave the node transform up to date.
            if (constructSolidGeometry)
                ConstructSolidGeometry();
            else
                UpdateSolarPanelTransformation();
        }

        /// <summary>
        /// Updates the solar panel elements transformation according to the
        /// objects size and a possible depth offset.
        /// </summary>
        private void UpdateSolarPanelTransformation()
        {
            if (visualizationObject == null)
                return;

            BaseRoofPanelProperties props = RoofPanelProps;

            // Each axis scales by configured size over model size, e.g. a width of 1.7 on a model
            // 0.85 wide gives 2.0; a zero model extent would divide by zero.
            if (props != null && objectSize != null) {
                Matrix4 scale = Matrix4.Scaling(props.Width / objectSize.x, props.Height / objectSize.y, props.Depth / objectSize.z);
                // The order is scale, then tilt to the reference normal, then the element's
                // placement, so the size applies along the panel's own axes.
                Matrix4 rot = Matrix4.RotationX(RefNormalRotationXY);

                scale.PostConcat(rot);
                scale.PostConcat(transformation.Matrix);

                // The centered model is pushed against the normal by half its depth so its back
                // face sits on the surface; e.g. depth 0.04, cladding offset 0.1 and extra offset
                // 0.02 shift it by 0.14.
                double depthOffset = 0.5 * Depth;                

                if(props.PositionType == BaseRoofPanelProperties.RoofPanelPositionType.OnCladding)
                    depthOffset += parentDepthOffset;

                depthOffset += props.DepthOffset;
                
                Vector3 offsetVec = refNormal * -depthOffset;

                scale.PostTranslate(offsetVec);

                visualizationObject.TransformControl.SetTransform(scale);
            }
            else {
                // Without properties or a measured size the node follows the element transform
                // unscaled.
                visualizationObject.TransformControl.SetTransform(transformation);
            }
        }

        /// <summary>
        /// Validates the roof crease of the parent element.
        /// </summary>
        private void ValidateRoofCrease()
        {
            // The roof area under the panel's position supplies the normal; if none is found the
            // panel is left untouched.
            Vector3 pos = transformation.ExtractTranslate();
            AECRoofElement newParent = Parent as AECRoofElement;

            if (newParent != null) {
                Vector3 pos2 = new Vector3(pos);
                RoofCrease newCrease = newParent.GetRoofCreaseAtPos(pos2);

                if (newCrease == null)
                    return;

                Vector3 newRefNormal = newCrease.GetCreaseNormal().Inverted();

                // A different crease or a changed normal needs a new orientation and a rebuild;
                // otherwise only position differences are applied.
                bool dirty = !newCrease.Equals(parentRoofCrease) ||
                             !newRefNormal.NearEqual(refNormal);

                if (!ReferenceEquals(newCrease, parentRoofCrease))
                    SetParentRoofCrease(newCrease);

                if (dirty) {
                    refNormal.CopyValuesFrom(newRefNormal);

                    // The transform is rebuilt as rotation about Z then move to the position,
                    // dropping any earlier rotation or scaling.
                    transformation.Reset();
                    transformation.RotateZ(RefNormalRotationZ);
                    transformation.Move(pos2);

                    // update solar panel
                    UpdateSolarPanel(false, true, false);
                }
                else {
                    // pos2 is a copy of pos; the shift applies only if the crease lookup moved
                    // that copy onto the roof, and opening solid, node and transform are shifted
                    // together so they stay aligned.
                    if (!pos.NearEqual(pos2)) {
                        Vector3 delta = pos2 - pos;

                        // opening solid?
                        if (openingSolid != null)
                            openingSolid.Translate(delta);

                        // visualization object?
                        if (visualizationObject != null)
                            visualizationObject.TransformControl.MoveBy(delta);

                        transformation.Move(delta);
                    }
                }
            }
        }
        #endregion
    }
}
