using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing.Design;
using System.IO;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Resources;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Openings;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Hatchures;

using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;

using Torvolio.CyMath;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;

using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;

using Torvolio.CySolid;

using Torvolio.CyCatalog;

namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Class that represents a door.
    /// <para>It contains all properties
    /// and methods to build and manipulate a door.</para>
    /// </summary>
    [Serializable]
    public class BaseDoor : BaseOpeningObject
    {
        #region class members
        // graphical representation
        private ISceneNode _doorDoor = null;
        // materials that are used by the door
        private MaterialList _loadedDoorMaterials;
        // the door group
        private ISceneNode _groupNodeDoor = null;
        // was the door opened in the previous solid construction
        private bool _wasOpenedInPreviousConstruction = false;
        // is the measure text visible
        private bool _measureTextVisible = false;
        // the height of the loaded object
        private double _loadedObjectHeight = 0.0;
        // id of the frame material
        private int _frameMatID = -1;
        #endregion // class members

        #region constructors
        /// <summary>
        /// Constructor of the class.
        /// <para>It builds the door with the materials from the palette.</para>
        /// </summary>
        /// <param name="doc">The document this door belongs to.</param>
        /// <param name="insertionParent">The parent where the door will be inserted.</param>
        /// <param name="transformation">The transformation that shall be applied to the object.</param>
        /// <param name="referenceNormal">The normal of a surface the door is inserted on.</param>
        /// <param name="propsList">A list containing all properties needed for door creation.</param>
        /// <param name="previewObject">A value indicating if the door is a preview object.</param>
        public BaseDoor(Document doc, AECElement insertionParent, Transform3D transformation,
            Vector3 referenceNormal, IList propsList, bool previewObject)
            : base(doc, (BaseOpeningElementContour)null, transformation, referenceNormal)
        {
            // get the door properties
            Type type = typeof(BaseDoor);
            foreach (object obj in propsList)
            {
                BaseProperties props = obj as BaseProperties;
                if (props == null)
                    continue;
                // Only door properties of sub type 0 are taken. A preview shares the palette's
                // instances, while a real door clones them so later edits don't change the
                // palette.
                if (props.BaseObjectType == type && props.BaseObjectSubType == 0)
                    objectProps.Add(previewObject ? props : (BaseProperties)props.Clone());
            }
            AdditionalElementsProperties addElemProps = AdditionalElementsProps;
            if (addElemProps != null)
            {
                // Preview objects instantiate fresh visu materials; real doors clone or
                // instantiate them so each door owns its own material instances.
                if (previewObject)
                    addElemProps.Materials.InstantiateVisuMaterials(true);
                else
                    addElemProps.Materials.CloneOrInstantiateVisuMaterials();
                // Shutter and fold ids are read only after UpdateVisuMaterials has placed those
                // materials in visualizationMaterials, because the index is assigned there.
                addElemProps.Materials.UpdateVisuMaterials(visualizationMaterials);
                shutterMatID = addElemProps.ShutterMaterial.VisuMaterialIndex;
                foldMatID = addElemProps.FoldProps.Material.VisuMaterialIndex;
            }
            if (previewObject)
                DoorProps.Materials.InstantiateVisuMaterials(true);
            else
                DoorProps.Materials.CloneOrInstantiateVisuMaterials();

            // set explicit wall parent if specified
            SetInsertionParent(insertionParent);

            // Update the door
            OnParentChanged();
            // The wall parent is set only for this first build so the door is sized and placed
            // against it, then cleared again so the door keeps no explicit parent beyond
            // construction.
            UpdateDoor(true, true, false);
            SetInsertionParent(null);

            // if inserted into element, set the symbol type to "Object Symbol"
            DoorRepresentationProperties prorep = DoorRepresentationProps;
            if (prorep != null)
            {
                // A door that brings its own plan symbol is drawn with that symbol. If it has
                // none, an ObjectSymbol setting left over from elsewhere falls back to Default,
                // because there is nothing to draw it with.
                if (elementSymbol != null)
                    prorep.RepresentationType = OpeningRepresentationType.ObjectSymbol;
                else if (prorep.RepresentationType == OpeningRepresentationType.ObjectSymbol)
                    prorep.RepresentationType = OpeningRepresentationType.Default;
                if (elementContour != null && !previewObject)
                    prorep.PredefinedRepresentation = elementContour.PredefinedRepresentation;
            }
        } // constructor

        /// <summary>
        /// This constructor makes a deep copy of a given door.
        /// </summary>
        /// <param name="source">The source door that shall be copied.</param>
        public BaseDoor(BaseDoor source)
            : base(source)
        {
            // clone the visualization object
            if (source._doorDoor != null)
            {
                // The copy takes this door's ObjectGuid so picking it in 3D selects this door.
                // LockDispose keeps the scene manager from freeing the node while the door still
                // owns it.
                _doorDoor = source._doorDoor.Clone(true, false);
                _doorDoor.GUID = ObjectGuid;
                _doorDoor.Selectable = true;
                _doorDoor.LockDispose = true;
            }
            else
                _doorDoor = null;

            _wasOpenedInPreviousConstruction = source._wasOpenedInPreviousConstruction;

            // clone the materials
            _loadedDoorMaterials = new MaterialList();
            // The materials are taken from the cloned node and not from the source list, so the
            // copy refers to its own material instances.
            if (_doorDoor != null)
                _doorDoor.ExtractMaterials(_loadedDoorMaterials);

            // clone the visualization object
            if (source._groupNodeDoor != null)
            {
                _groupNodeDoor = source._groupNodeDoor.Clone(true, false);
                _groupNodeDoor.GUID = ObjectGuid;
                _groupNodeDoor.Selectable = true;
                _groupNodeDoor.LockDispose = true;
            }
            else
                _groupNodeDoor = null;

            // update the materials
            UpdateAllMaterials();
        } // constructor

        /// <summary>
        /// Constructor of the class needed for deserialization.
        /// </summary>
        /// <param name="info">The serialization info.</param>
        /// <param name="ctxt">The streaming context.</param>
        protected BaseDoor(SerializationInfo info, StreamingContext ctxt) : base(info, ctxt)
        {
            // For compatibility reasons: sometimes the AdditionalElementsProperties are missing...
            if (AdditionalElementsProps == null)
                Properties.Add(new AdditionalElementsProperties(GetType(), 0));
        } // constructor
        #endregion // constructors

        #region properties
        /// <summary>
        /// Gets the door properties <see cref="BaseDoorProperties"/>.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Assigned)]
        public BaseDoorProperties DoorProps
        {
            get { return objectProps.GetTypedObject(typeof(BaseDoorProperties)) as BaseDoorProperties; }
        }

        /// <summary>
        /// Gets the default representation properties <see cref="DefaultRepresentationProperties"/>.
        /// </summary>
        public override OpeningRepresentationProperties RepresentationProps
        {
            get { return objectProps.GetTypedObject(typeof(DoorRepresentationProperties)) as OpeningRepresentationProperties; }
        }

        /// <summary>
        /// Gets the assignable door representation properties <see cref="DoorRepresentationProperties"/>.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strRepresentationProps", AssignablePropertyType.Assigned)]
        public DoorRepresentationProperties DoorRepresentationProps
        {
            get { return objectProps.GetTypedObject(typeof(DoorRepresentationProperties)) as DoorRepresentationProperties; }
        }
        #endregion // properties

        #region methods
        /// <summary>
        /// Indicates if an object can be mutated by a certain modification.
        /// </summary>
        /// <param name="modification">The modification that shall be applied to the object.</param>
        /// <returns>Returns true if the object can be changed by the modification.</returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // window/door can only be inserted, rotated or moved
            if (FlagSet.AnyFlagsSet(
                modification,
                Modifications.Transform |
                Modifications.Scale |
                Modifications.MoveVertex))
            {
                // Doors follow their wall, so free 3D transforms, scaling and direct geometry
                // edits are refused. Everything else is allowed.
                return false;
            }

            return true;
        } // IsMutableBy

        /// <summary>
        /// Override this to return the tool constraint used to mutate the given door with the given tool.
        /// </summary>
        /// <param name="tool">The tool mutating the door.</param>
        /// <param name="modification">The tool's modification of the door.</param>
        /// <returns>A tool constraint instance that constrains the given tool.</returns>
        public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
        {
            // Inside a wall, tools are constrained to movement along that wall.
            if (Parent != null && Parent is BaseWall)
                return new WallElementToolConstraint(tool, this, Parent as BaseWall);

            return base.GetMutationConstraint(tool, modification);
        } // GetMutationConstraint

        /// <summary>
        /// Clones a door.
        /// <para>Copies are linked to the original symbol. If the symbol is changed,
        /// all linked objects are changed, too.</para>
        /// </summary>
        /// <returns>The copied element <see cref="BaseDoor"/>.</returns>
        public override object Clone()
        {
            BaseDoor newDoor = new BaseDoor(this);
            newDoor.objectGuid = Guid.NewGuid();
            // The copy gets a new guid, and every node it owns is retagged with it. Otherwise a
            // pick in 3D would resolve to the original door.
            if (newDoor._doorDoor != null) newDoor._doorDoor.GUID = newDoor.objectGuid;
            if (newDoor._groupNodeDoor != null) newDoor._groupNodeDoor.GUID = newDoor.objectGuid;
            if (newDoor.visualizationObject != null) newDoor.visualizationObject.GUID = newDoor.objectGuid;
            return newDoor;
        } // Clone

        /// <summary>
        /// Create an undo-clone.
        /// </summary>
        public override object CloneUndo()
        {
            // The undo copy keeps the original guid, so restoring it gives back the same object
            // identity.
            return new BaseDoor(this);
        } // CloneUndo

        /// <summary>
        /// Retrieves the name to be displayed for the object type.
        /// </summary>
        /// <param name="nameCase">The case for the returned name.</param>
        /// <returns>The lower name for a door.</returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.Lower:
                    return ResourceHelper.GetString("strDoorSingular");
                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strDoorPlural");
                case TypeNameCase.Genitive:
                    return ResourceHelper.GetString("strDoorGenitive");
            }

            return base.GetTypeName(nameCase);
        } // GetTypeName

        /// <summary>
        /// Handles the ApplyingData event of an associated dialog page. It is called to
        /// determine if data can be applied to the object. This event does not test values for
        /// the actual data of the dialog's properties, but may be used to determine if dependencies
        /// within the dialog are valid.
        /// </summary>
        /// <param name="cancelEventArgs">
        /// Instance that provides additional information about the event
        /// and allows the handler to cancel applying the data.
        /// </param>
        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            base.OnApplyingData(cancelEventArgs);

            // The flag is captured before the data is applied, so it holds the value from before
            // the dialog change.
            _measureTextVisible = RepresentationProps.ShowMeasure;
        } // OnApplyingData

        /// <summary>
        /// Handles the AppliedData event of an associated dialog page. It is called to inform
        /// the object that the data of its dialog have been applied.
        /// </summary>
        /// <param name="eventArgs">An instance that provides some additional information.</param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            // if the object was opened before, open it again bevor the object is rebuilt
            if (_wasOpenedInPreviousConstruction && !DoorRepresentationProps.Open3D)
                OpenOrCloseDoor(false);

            // check the event arguements: if there are none, the door is built from scratch
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                UpdateDoor(true, true, false);
                return;
            }

            // otherwise update the door depending on the reason for the change
            switch (eventArgs.EventArgs.Reason)
            {
                case DialogChangeReason.PropertiesChanged:
                    // Solids are rebuilt only when the update level is at least
                    // 300 (medium). Lower levels just re-place the existing geometry.
                    UpdateDoor(false, eventArgs.EventArgs.UpdateLevel >= 300, false);
                    break;

                case DialogChangeReason.ObjectChanged:
                    UpdateDoor(true, true, false);
                    break;

                case DialogChangeReason.Reinit:
                    //  Nothingsymbol to do. The object is automatically initialized and updated, in the case the user changes its properties
                    break;

                case DialogChangeReason.MaterialChanged:
                    // The frame material is pushed into visualizationMaterials first, so the node
                    // refresh that follows sees the new material.
                    DoorProps.FrameMaterial.UpdateVisuMaterials(visualizationMaterials);
                    UpdateVisualizationObjectMaterials();
                    break;

                case DialogChangeReason.VisuChanged:
                    UpdateVisualizationObjectMaterials();
                    break;
            }
        } // OnAppliedData

        /// <summary>
        /// Opens or closes a window or a door in 3D.
        /// </summary>
        /// <param name="open">Open or close?</param>
        private void OpenOrCloseDoor(bool open)
        {
            // The model is centred (HardCenterObject), so its hinge edge lies at plus or minus
            // half the x extent. For a 0.9 wide leaf the pivot is at x = 0.45 or x = -0.45.
            Vector3 size = _doorDoor.GetWorldExtends();
            _doorDoor.GetWorldPosition();
            Vector3 openingPoint = new Vector3(size.x / 2, 0.0, 0.0);

            // A left hinge, or a model built as right hinged, turns about the +x edge with a
            // negative angle. All other cases turn about the -x edge with a positive angle, so the
            // leaf opens toward the same side in both cases.
            bool rotateBack = DoorProps.LeftHinge || ElementContour.ElementType == BaseOpeningObject.OpeningObjectType.SingleLeafRightHinge;
            if (!rotateBack)
            {
                openingPoint = new Vector3(-size.x / 2, 0.0, 0.0);
            }
            else
            {
                openingPoint = new Vector3(size.x / 2, 0.0, 0.0);
            }

            DoorRepresentationProperties dorep = DoorRepresentationProps;

            _doorDoor.TransformControl.Rotate(openingPoint, Vector3.unitZ, (rotateBack == open) ? -dorep.OpeningAngle : dorep.OpeningAngle);
            // The rotation is baked into the geometry. Opening the door again therefore rotates it
            // further unless the model was reloaded first.
            _doorDoor.ApplyTransformToGeometry();
            _wasOpenedInPreviousConstruction = open;
        } // OpenOrCloseDoor (1)

        /// <summary>
        /// Dontrols if the moie of the dialog pages is started by the object or the window manager. 
        /// </summary>
        /// <param name="args">The dialog page arguments.</param>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            // OnBeginDialog is called after this call, so all that needs to be done here
            // is to add the object dialog pages.
            if (args == null)
                return null;
            // The dialog pages must be added before PreventDefault is set, because the flag
            // applies to the page instance that AddDialogPages initialized.
            IList retList = AddDialogPages(args);

            // disable dragging of the dialog page -> once set, this stays forever for the dialog page instance,
            // which has been initialized through the called method AddDialogPages().
            args.PageDialog.PreviewEventHandling = PageEventHandlingType.PreventDefault;

            return retList;
        } // PreparePageDialog

        /// <summary>
        /// The fill properties as passed by the original catalog file assigned (without any modifications made by properties).
        /// </summary>
        public override List<HatchFillProperties> OrigFillProps
        {
            get { return new List<HatchFillProperties>(new HatchFillProperties[] { RepresentationProps.TopViewFillProps }); }
        } // OrigFillProps

        /// <summary>
        /// The line properties as passed by the original catalog file assigned (without any modifications made by properties).
        /// </summary>
        public override LineProperties OrigLineProps
        {
            get { return RepresentationProps.TopViewLineProps; }
        } // OrigLineProps

        /// <summary>
        /// Creates a door like it is used for the visualization process.
        /// </summary>
        /// <returns>Returns the created visualization object <see cref="SceneNode"/>.</returns>
        public override ISceneNode CreateVisualizationObject()
        {
            // create or update the door
            UpdateDoor(true, true, false);

            // now return the visualization object
            return GetVisualizationObject();
        } // CreateVisualizationObject

        /// <summary>
        /// Access the door's visualization object.
        /// </summary>
        /// <returns>The door's visualization object.</returns>
        public override ISceneNode GetVisualizationObject()
        {
            if (visualizationObject == null)
            {
                // maybe this door has no valid model or none of its models could be loaded, so
                // there is no need to create a valid visualization object
                if (_doorDoor == null && _groupNodeDoor == null)
                    return visualizationObject;

                // The visualization object is built lazily. ConstructSolidGeometry disposes it,
                // and the next call rebuilds it from the current nodes.
                visualizationObject = SceneManager.CreateGroupNode();
                visualizationObject.GUID = ObjectGuid;

                if (_doorDoor != null)
                    visualizationObject.AddChild(_doorDoor);

                if (_groupNodeDoor != null)
                    visualizationObject.AddChild(_groupNodeDoor);
                visualizationObject.Selectable = true;
                visualizationObject.LockDispose = true;

                // Update the materials
                UpdateVisualizationObjectMaterials();

                // set transform
                SetTransformToVisuObject(false);
            }

            return visualizationObject;
        } // GetVisualizationObject

        /// <summary>
        /// Creates a solid of the door containing all the necessary door geometry.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            mirrorOpeningSolid = false;
            BaseDoorProperties doorProps = DoorProps;
            if (doorProps != null && ElementContour != null)
            {
                // When the hinge side chosen in the properties differs from the side the model was
                // built for, the solid and the model are mirrored.
                if (!doorProps.LeftHinge && ElementContour.ElementType == OpeningObjectType.SingleLeafLeftHinge ||
                    doorProps.LeftHinge && ElementContour.ElementType == OpeningObjectType.SingleLeafRightHinge)
                {
                    mirrorOpeningSolid = true;
                }
            }
            // create base solids -> geometry for wall cutting and measuring text
            base.ConstructSolidGeometry();

            // the visu object won't be needed anymore
            if (_groupNodeDoor != null)
                _groupNodeDoor.LockDispose = false;
            // The old visualization object and solids are discarded before the frame is built, so
            // solids collects only this construction's frame.
            DisposeVisualizationObject(false);
            ClearSolidGeometry();

            // frame solids construction
            CreateFrameSolids();

            AdditionalElementsProperties addElemProps = AdditionalElementsProps;

            // create the visualization objects for the solids
            CreateSolidVisuObject();

            // create the shutters
            Solid shutterSolid = AdditionalElementsProps?.CreateShutterSolid(this, shutterMatID, false);
            if (shutterSolid != null)
                loadedShutter = shutterSolid.VisualizationObject(visualizationMaterials);
            // UpdateShutter runs even when no shutter solid was created. The shutter is added to
            // the group only when a shutter type is set and a node exists.
            UpdateShutter(false);
            if (addElemProps != null && addElemProps.ShutterType != ShutterType.None && loadedShutter != null)
                _groupNodeDoor.AddChild(loadedShutter);

            // create folding elements
            if (addElemProps != null)
            {
                if (addElemProps.FoldProps.Create)
                {
                    // The fold is built at half the wall depth, which places it at the wall face
                    // given that the door sits centred in the wall's depth.
                    ISceneNode fc = addElemProps.FoldProps.BuildFold(Depth / 2, foldMatID, true);
                    _groupNodeDoor.AddChild(fc);
                }
            }

            // update transform
            SetTransformToVisuObject(true);
        } // ConstructSolidGeometry

        /// <summary>
        /// Insert the specialized door representation for the top view.
        /// </summary>
        /// <param name="viewMan">The view manager to be used.</param>
        /// <param name="representationProps">The representation properties to be used.</param>
        /// <param name="topViewPoly">The top view poly to be filled with representation.</param>
        protected override void InsertOpeningFilling2DRep(ViewMan2D viewMan, OpeningRepresentationProperties representationProps, Poly3 topViewPoly)
        {
            if (!(viewMan is ViewManTopView))
                return;

            // A border is drawn only when both edge line styles are non-editable. In that case it
            // is drawn only while the door is selected, see DrawSelectedOnly below.
            LineProperties borderLineProps = (DoorRepresentationProps.InnerEdgeLineProps.LineStyle == LineStyle.NonEditable
                && DoorRepresentationProps.OuterEdgeLineProps.LineStyle == LineStyle.NonEditable) ?
                LineProperties.Default : LineProperties.Empty;
            // color drawing
            if (DrawCustom)
                borderLineProps.LineColor = CustomDrawColor;
            V2DPolygon poly = new V2DPolygon(new Poly2(topViewPoly, AxisType.Z), representationProps.TopViewFillProps,
                borderLineProps, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Shadow | V2DObjectBehaviorFlags.None);
            poly.DrawSelectedOnly = borderLineProps == LineProperties.Default;
            poly.Transform(transformation.Matrix);
            viewMan.InsertV2DObject(this, poly);
        } // InsertOpeningFilling2DRep

        /// <summary>
        /// Add custom tasks to the list of tasks.
        /// </summary>
        /// <param name="customTasks">List of tasks to be extended.</param>
        /// <returns>Whether 3D door opening is supported.</returns>
        public override bool AddCustomTasks(CustomTaskList customTasks)
        {
            customTasks.Add(new CustomTask(
                Strings.strOpenIn3D,
                OnOpenDoorIn3D,
                Shortcut.None
            ));

            return base.AddCustomTasks(customTasks);
        } // AddCustomTasks

        /// <summary>
        /// Called when the user initiates opening the door in 3D.
        /// </summary>
        /// <param name="sender">Unused.</param>
        /// <param name="e">Unused.</param>
        private void OnOpenDoorIn3D(object sender, EventArgs e)
        {
            DoorRepresentationProperties repProps = DoorRepresentationProps;

            Openings.OpenIn3DDialog form = new Openings.OpenIn3DDialog();
            form.TakeParams(repProps.Open3D, repProps.OpeningAngle);

            if (form.ShowDialog() != DialogResult.OK)
                return;

            repProps.Open3D = form.OpenIn3D;
            repProps.OpeningAngle = form.Angle;

            // need to remove and re-insert ourselves into the view manager
            // as the rebuild here potentially changes the top view polygon
            // that was used when inserting into the visu 2D data structures
            Document.ViewManRemove(this, false);
            UpdateDoor(true, true, false);
            Document.ViewManInsert(this, false);
        } // OnOpenDoorIn3D
        #endregion method

        #region OpeningObject
        /// <summary>
        /// Gets or sets the width of the opening.
        /// </summary>
        /// <value>The width of the opening.</value>
        public override double Width
        {
            get { return DoorProps.Width; }
            set { DoorProps.Width = value; }
        } // Width

        /// <summary>
        /// Gets or sets the height of the opening.
        /// </summary>
        /// <value>The height of the opening.</value>
        public override double Height
        {
            get { return DoorProps.Height; }
            set { DoorProps.Height = value; }
        } // Height

        /// <summary>
        /// Gets the opening properties.
        /// </summary>
        /// <value>The opening properties.</value>
        [AssignableProperty(typeof(ResourceHelper), "strOpeningProps", AssignablePropertyType.Assigned)]
        public override BaseOpeningProperties OpeningProps
        {
            get { return base.OpeningProps; }
        } // OpeningProps

        /// <summary>
        /// Gets the opening attributes.
        /// </summary>
        /// <value>The opening attributes.</value>
        public override OpeningObjectProperties OpeningObjectProps
        {
            get { return objectProps.GetTypedObject(typeof(BaseDoorProperties)) as OpeningObjectProperties; }
        } // OpeningObjectProps
        #endregion // OpeningObject

        #region IReconstructible
        /// <summary>
        /// Reconstructs the solid geometry with respect to this objects parent.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            // Reconstruction runs at most once until the base class resets the flag.
            if (reconstructedSolidGeometry)
                return;

            OnParentChanged();

            // The object file is reloaded with rebuildLoadedMaterials set, so the materials
            // restored from the saved visualizationMaterials are kept instead of being replaced by
            // the file's defaults.
            UpdateDoor(true, false, true);

            // This type of door shall also have a measure text -> each door shall have both, a measure symbol and measure text
            BOpeningMeasureText[] symbText = FindOpeningMeasureText();
            if (symbText != null && symbText[0] != null)
            {
                // Initialize the OpeningRepresentationProperties: It contains all parameters (ShowMeasure, AutoMeasureLineLength, ...)
                OpeningRepresentationProperties repProps = base.Properties.GetTypedObject(typeof(OpeningRepresentationProperties), true) as OpeningRepresentationProperties;

                // A door that has a measure symbol is forced to also show its measure text, with
                // an automatic line length.
                if (repProps != null && !repProps.ShowMeasure)
                {
                    // this window/door type may have a measure symbol,
                    // but does not contain a measure text by default
                    repProps.ShowMeasure = true;
                    repProps.AutoMeasureLineLength = true;
                }
            }

            base.OnReconstructSolidGeometry();
        } // OnReconstructSolidGeometry
        #endregion

        #region IFloor
        /// <summary>
        /// Handle the adding of a new story.
        /// </summary>
        /// <param name="story">The new story that was created.</param>
        /// <param name="offset">Offset between the objects coordinate system and the new story coordinate system.</param>
        public override void OnNewStoryInserted(BStory story, double offset)
        {
            // The visualization object must exist before the base class shifts the door into the
            // new story.
            visualizationObject = GetVisualizationObject();
            base.OnNewStoryInserted(story, offset);
        } // OnNewStoryInserted
        #endregion

        #region ILevel
        /// <summary>
        /// Gets or sets the level of the door.
        /// </summary>
        public override double Level
        {
            get { return DoorProps.ParapetHeight; }
            set { DoorProps.ParapetHeight = value; }
        } // Level
        #endregion

        #region door methods
        /// <summary>
        /// Updates a door with respect to the given data.
        /// </summary>
        /// <param name="reloadObjectFile">Reload the object file?</param>
        /// <param name="constructSolidGeometry">Construct solid geometry?</param>
        /// <param name="rebuildLoadedMaterials">Rebuild the loaded materials?</param>
        public void UpdateDoor(bool reloadObjectFile, bool constructSolidGeometry, bool rebuildLoadedMaterials)
        {
            BaseDoorProperties doorProps = DoorProps;

            if (doorProps == null)
                return;

            // adjust the wall position
            if (Foil != null)
            {
                // This is the sill height of the door above the working plane, taken from its
                // centre. With the centre at z 1.15, a height of 2.1 and the plane at 0, z is 0.1.
                // With Level 0.1 nothing moves; with Level 0.3 the door moves up by 0.2.
                double z = transformation.ExtractTranslate().z - 0.5 * (Height) - Foil.WorkingPlane.PlanePoint.z;
                if (!Util.NearEqual(z, Level))
                    transformation.Move(0, 0, Level - z);
                if (constructSolidGeometry)
                    ValidateMeasureText(false);
            }

            // load the object file
            string objFile = null;
            if (reloadObjectFile)
            {
                objFile = doorProps.ObjectFile;
                // If the file is missing, the current model and its materials stay. Only the
                // material list is rebuilt.
                if (string.IsNullOrEmpty(objFile) || !File.Exists(objFile))
                {
                    reloadObjectFile = false;
                    UpdateAllMaterials();
                }
            }

            if (reloadObjectFile)
            {
                bool adopt = true;
                // The materials are adopted only when the same file is reloaded or the materials
                // are rebuilt. A new file discards the previous model's materials.
                if (string.IsNullOrEmpty(latestObjectFile) || string.Compare(latestObjectFile, objFile, true) != 0)
                    adopt = false;
                if (rebuildLoadedMaterials) adopt = true;

                if (_doorDoor != null)
                {
                    if (!adopt)
                    {
                        // The materials are unlocked only when they are discarded, so disposing
                        // the node frees them too. Adopted materials stay locked and survive the
                        // dispose.
                        foreach (IMaterial material in _loadedDoorMaterials)
                            material.LockDispose = false;
                    }
                    _doorDoor.LockDispose = false;
                    SceneManager.DisposeSceneNode(_doorDoor); _doorDoor = null;
                    if (!adopt)
                        _loadedDoorMaterials.Clear();
                }

                _doorDoor = SceneManager.LoadSceneNode(objFile);
                // The model is centred so that scaling in SetTransformToVisuObject and the hinge
                // pivot in OpenOrCloseDoor both work about its middle.
                _doorDoor.HardCenterObject();
                _doorDoor.GUID = ObjectGuid;
                _doorDoor.Selectable = true;
                _doorDoor.LockDispose = true;
                // The y extent is the leaf thickness of the model. It is used for depth placement
                // when the contour is outside.
                _loadedObjectHeight = _doorDoor.GetWorldExtends().y;
                latestObjectFile = objFile;
                _wasOpenedInPreviousConstruction = false;

                // The contour and symbol come from the file just loaded. objectReverted is reset
                // because a fresh model has unreversed faces.
                elementContour = BaseOpening.ReadOpeningElementChunkFromSceneNode(_doorDoor);
                objectReverted = false;
                PersistentSymbol ch = SymbolLoader.ReadSymbolChunkFromSceneNode(_doorDoor);
                if (ch != null)
                    elementSymbol = ch.V2DObjects;

                objectSize = _doorDoor.GetWorldExtends();

                if (rebuildLoadedMaterials)
                {
                    if (_loadedDoorMaterials == null)
                        _loadedDoorMaterials = new MaterialList();
                    if (loadedShutterMaterials == null)
                        loadedShutterMaterials = new MaterialList();
                    _loadedDoorMaterials.Clear();
                    loadedShutterMaterials.Clear();
                    // The materials saved in visualizationMaterials are split up again. Indices
                    // recorded in LoadedShutterMaterialIds go back to the shutter list, and the
                    // rest, other than those the door properties own, go back to the model. This
                    // must run before UpdateAllMaterials clears those ids.
                    for (int i = 0; i < visualizationMaterials.Count; ++i)
                    {
                        IMaterial material = visualizationMaterials[i];
                        if (!doorProps.Materials.ContainsVisuMaterial(material))
                        {
                            if (AdditionalElementsProps != null && AdditionalElementsProps.LoadedShutterMaterialIds.Contains(i))
                                loadedShutterMaterials.Add(material);
                            else
                                _loadedDoorMaterials.Add(material);
                        }
                    }
                    // The restored list replaces the file's own materials on the node, so saved
                    // edits win.
                    _doorDoor.ReassignMaterials(_loadedDoorMaterials);
                }
                else if (!adopt)
                {
                    if (_loadedDoorMaterials == null)
                        _loadedDoorMaterials = new MaterialList();
                    // A new model brings its own materials, which become the door's loaded
                    // materials.
                    _doorDoor.ExtractMaterials(_loadedDoorMaterials);
                }
                else
                    _doorDoor.ReassignMaterials(_loadedDoorMaterials);
            }

            DoorRepresentationProperties dorep = DoorRepresentationProps;
            // The leaf is opened after loading, on the fresh geometry, and before the solids and
            // transform are set.
            if (dorep.Open3D && _doorDoor != null && !_wasOpenedInPreviousConstruction)
                OpenOrCloseDoor(true);

            // update solids, if demanded
            if (constructSolidGeometry)
                ConstructSolidGeometry();
            else
                SetTransformToVisuObject(true);

            // update materials
            UpdateAllMaterials();
        } // UpdateDoor

        /// <summary>
        /// Create a default top view representation.
        /// </summary>
        /// <param name="topViewPoly">The top view polygon to be filled.</param>
        /// <returns>A default representation for top view.</returns>
        public override V2DObjectList CreateDefaultTopViewRepresentation(Poly3 topViewPoly)
        {
            V2DObjectList topView2DRep = new V2DObjectList();

            BaseDoorProperties doorProps = DoorProps;
            DoorRepresentationProperties doorRepProps = DoorRepresentationProps;

            // if there are no properties or no 2D representation defined,
            // do not create a representation
            if (doorProps == null || doorRepProps == null || doorRepProps.DefaultRepresentationType == DoorRepresentationProperties.DoorRepresentationType.None)
                return topView2DRep;

            // prepare values
            double width = Width;
            double leftOffset = -0.5 * Width;
            double rightOffset = 0.5 * Width;
            BBox2 bbox = (elementContour != null) ? elementContour.GetBBox() : null;
            // The contour's box replaces the nominal width only when the contour has a non-zero
            // original size in both directions.
            if (bbox != null && !Util.NearZero(elementContour.ParentOrigSize.x) && !Util.NearZero(elementContour.ParentOrigSize.y))
            {
                width = bbox.Width;
                leftOffset = bbox.min.x;
                rightOffset = bbox.max.x;
            }

            BaseOpeningProperties openProps = OpeningProps;
            // An outside rabbet takes the width on both sides. For example 1.0 less 0.05 and 0.05
            // gives 0.9.
            if (openProps != null && openProps.RabbetType == RabbetType.Outside)
            {
                width -= openProps.RabbetLeft;
                width -= openProps.RabbetRight;
            }
            bool isDoubleLeaf = (elementContour != null) ? elementContour.ElementType == OpeningObjectType.DoubleLeaf : false;

            double leftSidePartOffset = 0.0;
            double rightSidePartOffset = 0.0;

            LineProperties lineProps = new LineProperties(doorRepProps.TopViewLineProps);
            if (DrawCustom)
                lineProps.LineColor = CustomDrawColor;

            // create and insert the door side parts
            if (elementContour != null && !doorRepProps.HideDoorSideParts)
            {
                if (objectReverted ? elementContour.SidePartRight : elementContour.SidePartLeft)
                {
                    // The side part width is given in model units and is scaled to the drawn
                    // width. With a width of 1.2, a model width of 1.0 and a side part of 0.3, the
                    // offset is 0.36. A reversed model swaps left and right.
                    leftSidePartOffset = width / objectSize.x * (objectReverted ? elementContour.SidePartRightWidth : elementContour.SidePartLeftWidth);
                    double leftRepOffset = leftOffset + 0.5 * leftSidePartOffset;
                    DrawWindowRepresentation(topView2DRep, topViewPoly,
                        leftRepOffset, leftSidePartOffset,
                        doorRepProps.SidePartRepresentationType, lineProps,
                        doorRepProps.SidePartUseRabbetDepth, doorRepProps.SidePartJambWidth,
                        doorRepProps.SidePartLineDistance);

                    // create separation line
                    V2DLine leftSeparationLine = new V2DLine(
                        new Line2(
                        leftOffset + leftSidePartOffset, 0.5 * this.parentDepth,
                        leftOffset + leftSidePartOffset, -0.5 * this.parentDepth),
                        lineProps,
                        V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Shadow);

                    topView2DRep.Add(leftSeparationLine);
                }

                if (objectReverted ? elementContour.SidePartLeft : elementContour.SidePartRight)
                {
                    rightSidePartOffset = width / objectSize.x * (objectReverted ? elementContour.SidePartLeftWidth : elementContour.SidePartRightWidth);
                    double rightRepOffset = 0.5 * width - 0.5 * rightSidePartOffset;
                    DrawWindowRepresentation(topView2DRep, topViewPoly,
                        rightRepOffset, rightSidePartOffset,
                        doorRepProps.SidePartRepresentationType, lineProps,
                        doorRepProps.SidePartUseRabbetDepth, doorRepProps.SidePartJambWidth,
                        doorRepProps.SidePartLineDistance);

                    // create separation line
                    V2DLine rightSeparationLine = new V2DLine(
                        new Line2(
                        0.5 * width - rightSidePartOffset, 0.5 * this.parentDepth,
                        0.5 * width - rightSidePartOffset, -0.5 * this.parentDepth),
                        lineProps,
                        V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Shadow);

                    topView2DRep.Add(rightSeparationLine);
                }
            }

            // calculate the door's width without the door side parts
            double doorWidth = width - (leftSidePartOffset + rightSidePartOffset);
            double doorOffset = 0.0;
            // now calculate the door's offset
            if (leftSidePartOffset > rightSidePartOffset)
                doorOffset = leftSidePartOffset + 0.5 * doorWidth - rightOffset;
            else
                doorOffset = rightOffset - (rightSidePartOffset + 0.5 * doorWidth);

            // now create and insert in every case door representation
            if (doorRepProps.PredefinedRepresentation != PredefinedRepresentationType.Default)
            {
                DrawDoorPredefinedRepresentation(topView2DRep, topViewPoly, doorOffset, doorWidth,
                    doorRepProps.PredefinedRepresentation, lineProps, doorProps.LeftHinge,
                    isDoubleLeaf, doorRepProps.DoubleLineDoor, doorRepProps.LineDistance);
            }
            else
            {
                DrawDoorRepresentation(topView2DRep, topViewPoly, doorOffset, doorWidth,
                    doorRepProps.DefaultRepresentationType, lineProps, doorProps.LeftHinge,
                    isDoubleLeaf, doorRepProps.DoubleLineDoor, doorRepProps.LineDistance);
            }

            return topView2DRep;
        } // CreateDefaultTopViewRepresentation

        #region user graphic
        /// <summary>
        /// Sets the transformation for the visu objects.
        /// </summary>
        /// <param name="updateMeasureText">Not used.</param>
        private void SetTransformToVisuObject(bool updateMeasureText)
        {
            if (_doorDoor != null)
            {
                BaseOpeningProperties openingProps = OpeningProps;
                BaseDoorProperties doorProps = DoorProps;
                if (doorProps != null && this.objectSize != null)
                {
                    Matrix4 objectTransformation;
                    if (mirrorOpeningSolid)
                    {
                        objectTransformation = Matrix4.Mirror(Plane.planeYZ);
                        // Mirroring turns the face winding around, so the faces are reverted once.
                        // objectReverted prevents flipping them back on the next call.
                        if (!objectReverted)
                        {
                            _doorDoor.RevertFaces();
                            objectReverted = true;
                        }
                    }
                    else
                    {
                        objectTransformation = new Matrix4();
                    }
                    double objectWidth, objectHeight, zOffset;
                    doorProps.GetFinalObjectDimensions(out objectWidth, out objectHeight, out zOffset);
                    // The floor offset shortens the door, and half of it raises the centre, so the
                    // top edge stays where it was.
                    objectHeight -= floorOffset;
                    zOffset += 0.5 * floorOffset;
                    // Only x and z are scaled to the final size; the depth of the model is kept.
                    // Example: a width of 1.0 on a 0.9 model scales x by about 1.11.
                    objectTransformation.PostScale(objectWidth / objectSize.x, 1.0, objectHeight / objectSize.z);
                    objectTransformation.PostConcat(transformation.Matrix);

                    // depth offset of the door within the wall
                    double depthOffset = 0.5 * parentDepth - (elementContour.DepthCorrection + 0.5 * elementContour.ElementThickness);
                    depthOffset -= doorProps.DoorRebate;
                    if (elementContour.IsOutside)
                        depthOffset -= 0.5 * _loadedObjectHeight + parentDepth;
                    if (openingProps != null)
                    {
                        if (openingProps.RabbetType != RabbetType.Outside)
                        {
                            if (!elementContour.IsOutside)
                                depthOffset -= openingProps.RabbetDepth;
                        }
                        else
                            depthOffset -= (elementContour.IsOutside ? openingProps.RabbetDepth : 0.0) - elementContour.ElementThickness;
                    }
                    // The offset runs against the reference normal, while z is set absolutely to
                    // the computed height offset.
                    Vector3 refOff = refNormal * -depthOffset;
                    refOff.z = zOffset;
                    objectTransformation.PostTranslate(refOff);
                    _doorDoor.TransformControl.SetTransform(objectTransformation);
                }
                else
                    _doorDoor.TransformControl.SetTransform(transformation);
            }

            // The frame group uses the bare transformation, because its solids are already built
            // to size.
            if (_groupNodeDoor != null)
                _groupNodeDoor.TransformControl.SetTransform(transformation);
        } // SetTransformToVisuObject

        /// <summary>
        /// Rebuilds the list of visualization materials for the loaded door model. Must be called, if a material,
        /// which is part of the model has changed.
        /// </summary>
        private void UpdateAllMaterials()
        {
            BaseDoorProperties doorProps = DoorProps;

            if (doorProps == null)
                return;

            // clear the loaded visu->material vector
            visualizationMaterials.Clear();

            // now fill the visu materials
            if (_loadedDoorMaterials != null)
                visualizationMaterials.AddRange(_loadedDoorMaterials);

            // load the door frame material if not default material
            AECMaterial material = doorProps.FrameMaterial as AECMaterial;
            if (material != null)
            {
                // The index is reset so the material is added again to the list that was just
                // cleared and gets a valid new index.
                material.ResetVisuMaterialIndex();
                material.UpdateVisuMaterials(visualizationMaterials);
                _frameMatID = material.VisuMaterialIndex;
            }

            AdditionalElementsProperties addElemProps = AdditionalElementsProps;
            if (addElemProps != null)
            {
                addElemProps.FoldProps.Material.ResetVisuMaterialIndex();
                addElemProps.ShutterMaterial.ResetVisuMaterialIndex();
                addElemProps.Materials.UpdateVisuMaterials(visualizationMaterials);
                foldMatID = addElemProps.FoldProps.Material.VisuMaterialIndex;
                shutterMatID = addElemProps.ShutterMaterial.VisuMaterialIndex;
                addElemProps.LoadedShutterMaterialIds.Clear();
                // The ids are recorded so a later rebuild with rebuildLoadedMaterials can tell
                // shutter materials apart from model materials.
                int startIndex = visualizationMaterials.Count;
                if (loadedShutterMaterials != null && loadedShutterMaterials.Count > 0)
                {
                    visualizationMaterials.AddRange(loadedShutterMaterials);
                    for (int i = startIndex; i < startIndex + loadedShutterMaterials.Count; ++i)
                        addElemProps.LoadedShutterMaterialIds.Add(i);
                }
            }
        } // UpdateAllMaterials

        /// <summary>
        /// Loads the frame for the door and inserts a frame solid into the door's solid list.
        /// </summary>
        private void CreateFrameSolids()
        {
            BaseDoorProperties doorProps = DoorProps;
            if (doorProps.FrameType == DoorFrameType.NoFrame || elementContour == null)
                return;
            BaseOpeningProperties openingProps = OpeningProps;

            double yOffset = 0.0;
            if (doorProps.FrameType == DoorFrameType.Block && openingProps != null)
            {
                if (openingProps.RabbetType != RabbetType.Outside)
                    yOffset = 0.5 * parentDepth - (openingProps.RabbetDepth + 0.5 * doorProps.FrameDepth);
                else
                    yOffset = 0.5 * parentDepth - openingProps.RabbetDepth + 0.5 * doorProps.FrameDepth;
            }

            // copy the window frame and move it on top to mount it to the frame solid
            BaseOpeningElementContour openingFrame = (BaseOpeningElementContour)elementContour.Clone();
            // The contour is copied and scaled, so the shared elementContour stays at its original
            // size.
            openingFrame.ScaleTo(Width, Height);
            Poly2 wf1 = openingFrame.GetPolygon();
            // Clockwise winding is required by CutLeftOverLine, which keeps only edges that run in
            // +x.
            wf1.Winding = WindingRule.ClockWise;

			if (!Util.NearZero(refNormalRotation))
			{
				wf1.Rotate(refNormalRotation);
			}

            CutLeftOverLine(wf1);

            // raise the contour to the XZplane
            Poly3 wf2 = wf1.Raise(AxisType.Y, Plane.planeXZ);
            // The path is left open so the sweep doesn't close it across the bottom of the
            // opening.
            wf2.Closed = false;

            Poly3 pathPoly = new Poly3();
            pathPoly.Closed = true;

            switch (doorProps.FrameType)
            {
                case DoorFrameType.Block:
                default:
                    // Block profile: a FrameWidth by FrameDepth rectangle centred on the frame
                    // line.
                    pathPoly.Points.Add(new Vector3(0.0, -0.5 * doorProps.FrameDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(doorProps.FrameWidth, -0.5 * doorProps.FrameDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(doorProps.FrameWidth, 0.5 * doorProps.FrameDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(0.0, 0.5 * doorProps.FrameDepth, 0.0));
                    break;
                case DoorFrameType.Enclosing:
                    // Enclosing profile: it wraps round both wall faces by FrameDepth and reaches
                    // RevealDepth into the opening.
                    pathPoly.Points.Add(new Vector3(0.0, -0.5 * parentDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(-doorProps.FrameWidth, -0.5 * parentDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(-doorProps.FrameWidth, -0.5 * parentDepth - doorProps.FrameDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(doorProps.RevealDepth, -0.5 * parentDepth - doorProps.FrameDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(doorProps.RevealDepth, 0.5 * parentDepth + doorProps.FrameDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(-doorProps.FrameWidth, 0.5 * parentDepth + doorProps.FrameDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(-doorProps.FrameWidth, 0.5 * parentDepth, 0.0));
                    pathPoly.Points.Add(new Vector3(0.0, 0.5 * parentDepth, 0.0));
                    break;
            } // switch

            // make the frame solid
            Solid frameSolid = new Solid();
            frameSolid.Sweep(pathPoly, wf2, _frameMatID, _frameMatID, _frameMatID, -1);
            // The texture follows the first contour edge, so the grain runs along the frame.
            frameSolid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(wf2.Points[0], wf2.Points[1]);
            frameSolid.Translate(0.0, yOffset, 0.0);
            solids.Add(frameSolid);
        } // CreateFrameSolids

        /// <summary>
        /// Creates visualization objects for all solids.
        /// </summary>
        private void CreateSolidVisuObject()
        {
            // clean up existing visu object
            if (_groupNodeDoor != null)
            {
                // The frame material is locked so disposing the old group node doesn't free it;
                // the new solids still use it.
                if (_frameMatID >= 0 && _frameMatID < visualizationMaterials.Count)
                    visualizationMaterials[_frameMatID].LockDispose = true;
                _groupNodeDoor.LockDispose = false;
                SceneManager.DisposeSceneNode(_groupNodeDoor);
                _groupNodeDoor = null;
            }

            // create group node for the door
            _groupNodeDoor = SceneManager.CreateGroupNode();
            // The group node gets Guid.Empty, while the selectable guid sits on the visualization
            // object itself.
            _groupNodeDoor.GUID = Guid.Empty;

            // create the visualization objects for the solids
            foreach (Solid solid in solids)
            {
                ISceneNode groupNodeWindow = solid.VisualizationObject(VisualizationMaterials);
                _groupNodeDoor.AddChild(groupNodeWindow);
            }

            _groupNodeDoor.Selectable = true;
            _groupNodeDoor.LockDispose = true;
        }

        /// <summary>
        /// Updates the materials of the nodes of the visualization object.
        /// </summary>
        private void UpdateVisualizationObjectMaterials()
        {
            if (visualizationObject == null)
                return;

            UpdateDoorVisuMaterials(visualizationObject);
        } // UpdateVisualizationObjectMaterials

        private void UpdateDoorVisuMaterials(ISceneNode node)
        {
            if (node == null)
                return;

            // Nodes whose index falls outside the list keep their current material.
            if (node.SolidMaterialIndex >= 0 && node.SolidMaterialIndex < visualizationMaterials.Count)
            {
                node.Material.CopyFrom(visualizationMaterials[node.SolidMaterialIndex], false);

                // The texture transforms are matched by index, so frame, fold and shutter need
                // distinct ids to get their own transforms.
                if (node.SolidMaterialIndex == _frameMatID)
                    node.TextureTransform.CopyValuesFrom(DoorProps.FrameTexTransform);
                if (node.SolidMaterialIndex == foldMatID && AdditionalElementsProps != null)
                    node.TextureTransform.CopyValuesFrom(AdditionalElementsProps.FoldProps.TextureTransform);
                if (node.SolidMaterialIndex == shutterMatID && AdditionalElementsProps != null)
                    node.TextureTransform.CopyValuesFrom(AdditionalElementsProps.LintelTextureTransform);
            }

            for (int i = 0; i < node.ChildCount; ++i)
                UpdateDoorVisuMaterials(node.GetChild(i));
        } // UpdateDoorVisuMaterials

        /// <summary>
        /// Removes all the lines that are left of the elements edge polygon
        /// </summary>
        /// <param name="contourWall">the element's edge polygon</param>
        private void CutLeftOverLine(Poly2 contourWall)
        {
            if (contourWall.EdgeCount < 1)
                return;

            Line2List origEdges = contourWall.GetEdges();
            Line2List cutedLines = new Line2List();

            for (int k = 0; k < origEdges.Count; k++)
            {
                // Edges running in -x are removed, which is the return side of a clockwise
                // contour. Example: for a rectangle, only the top edge from right to left goes.
                if (origEdges[k].p2.x - origEdges[k].p1.x < 0)
                    cutedLines.Add(origEdges[k]);
            }

            foreach (Line2 line in cutedLines)
                origEdges.Remove(line);

            Poly2 newContour = new Poly2(origEdges);

            // If every edge would be removed, the original contour is kept.
            if (newContour.EdgeCount > 0)
                contourWall.CopyValuesFrom(newContour);
        } // CutLeftOverLine
        #endregion // user graphic
        #endregion // door methods
    } // class BaseDoor
} // Torvolio.CaltaRa.Elements
