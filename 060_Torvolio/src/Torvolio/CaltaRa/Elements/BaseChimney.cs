#region Using Directives

using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Collections.Generic;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Groups;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements.Chimney;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;

#endregion // Using Directives


namespace Torvolio.CaltaRa.Elements
{
    /// <summary>
    /// Base class for a chimney construction.
    /// </summary>
    [Serializable()]
    [ClassVersion(2)]
    public class BaseChimney : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider

        , IAreaProvider

        , IVolumeProvider

        , IReshapeable, ISnapable
    {

        public enum AreaType
        {
            ContactArea,
            SurfaceArea,
            // The callers name these; each has its own value.
            Contact, Surface, CrossSection, Lateral,
        }


        #region Member

        private CaltaRa.Model.BStory assignedStory;
        private readonly Guid assignedStoryGuid;
        private readonly GuidCollList storyGuids = new GuidCollList();

        private BaseRoof assignedRoof;
        private readonly Guid assignedRoofGuid;

        private readonly Vector3List anchorPoints = new Vector3List();

        private readonly Line3List measureIntersectionLines = new Line3List();

        private double previousRotation;

        #endregion Member


        #region Constructors

        /// <summary>
        /// Initializes a new instance of the Chimney class.
        /// </summary>
        /// <param name="doc">
        /// Document reference.
        /// </param>
        /// <param name="pos">
        /// Chimney position.
        /// </param>
        /// <param name="propsList">
        /// Properties list.
        /// </param>
        /// <param name="story">
        /// Assigned assignedStory.
        /// </param>
        public BaseChimney(Document doc, Vector3 pos, IList propsList, BStory story)
            : base(doc)
        {
            ObjectVersion = 2;

            // Only properties for exactly this type with sub-type 0 are taken over.
            var type = typeof(BaseChimney);

            // Find chimney properties owned in properties list; identified by type
            foreach (var obj in propsList)
            {
                if (obj is BaseProperties data && data.BaseObjectType == type && data.BaseObjectSubType == 0)
                {
                    // Object owner is document, just add it; if already assigned it throws an exception.
                    objectProps.Add((BaseProperties)data.Clone());
                }
            }

            var props = Props;

            // Rotate
            transformation.Rotate(props.Rotation);

            // Move
            transformation.Move(pos);

            // Instantiate visu materials
            props.Materials.CloneOrInstantiateVisuMaterials();

            // Update visu materials
            props.Materials.UpdateVisuMaterials(visualizationMaterials);

            // Without a story, the current story of the current building is used.
            if (story == null)
            {
                var environment = AECManager.GetEnvironment(objectDocument);
                assignedStory = environment.CurrentBuilding.CurrentStory;
            }
            else
            {
                assignedStory = story;
            }

            UpdateHeightAndAssignedStories();
        }
        /// <summary>
        /// Initializes a new instance of the Chimney class.
        /// </summary>
        /// <param name="doc">
        /// Document reference.
        /// </param>
        /// <param name="referenceChimney">
        /// Chimney properties to assign to newly created chimney.
        /// </param>
        /// <param name="propsList">
        /// Properties list.
        /// </param>
        public BaseChimney(Document doc, BaseChimney referenceChimney, IList propsList)
            : base(doc)
        {
            var type = typeof(BaseChimney);

            // Find chimney properties owned in properties list; identified by type
            foreach (var obj in propsList)
            {
                if (obj is BaseProperties data && data.BaseObjectType == type && data.BaseObjectSubType == 0)
                {
                    // Object owner is document, just take it over; if already assigned it throws an exception.
                    objectProps.Add(data);
                }
            }

            var props = Props;

            if (referenceChimney != null)
            {
                assignedStory = referenceChimney.assignedStory;

                // Copy references to all assigned cladding story guids
                if (referenceChimney.storyGuids != null)
                    storyGuids.AddRange(referenceChimney.storyGuids);
            }
            else
            {
                var environment = AECManager.GetEnvironment(doc);
                // Without an environment, the story stays null and a single 2.8 segment is built.
                if (environment != null)
                    assignedStory = environment.CurrentBuilding.CurrentStory;
            }

            // Instantiate visu materials
            props.Materials.CloneOrInstantiateVisuMaterials();

            // Update visu materials
            props.Materials.UpdateVisuMaterials(visualizationMaterials);

            // Rotate
            transformation.Rotate(Props.Rotation);

            UpdateHeightAndAssignedStories();
        }

        /// <summary>
        /// Initializes a new instance of the BaseChimney class.
        /// </summary>
        /// <param name="source">
        /// Intende to clone from.
        /// </param>
        public BaseChimney(BaseChimney source)
            : base(source)
        { }

        /// <summary>
        /// Initializes a new instance of the BaseChimney class.
        /// </summary>
        /// <param name="info">
        /// Deserialization info.
        /// </param>
        /// <param name="context">
        /// Streaming context.
        /// </param>
        protected BaseChimney(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            assignedStoryGuid = (Guid)info.GetValue("Story", typeof(Guid));
            // Version 1 data has no roof entry, so the roof guid stays empty.
            if (ObjectVersion > 1)
                assignedRoofGuid = (Guid)info.GetValue("Roof", typeof(Guid));
        }

        #endregion Constructors


        #region Overrides BaseObject
        /// <summary>
        /// Raises the <see cref="CyCore.BaseObject.ApplyingData"/> event.
        /// </summary>
        /// <param name="cancelEventArgs">
        /// Cancel Event Arguments.
        /// </param>
        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            // Read before base.OnApplyingData so that the value from before the dialog changes it
            // is captured. OnAppliedData needs this value to rotate by the difference.
            previousRotation = Props.Rotation;
            base.OnApplyingData(cancelEventArgs);
        }

        /// <summary>
        /// Raises the <see cref="CyCore.BaseObject.AppliedData"/> event.
        /// </summary>
        /// <param name="eventArgs">
        /// Event Arguments.
        /// </param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);

            var props = Props;
            if (props == null)
                return;

            // Rotate according to rotation
            transformation.Rotate(transformation.Matrix.Origin, Vector3.unitZ, props.Rotation - previousRotation);

            // Default material?
            if (props.DefaultMaterialStoryID > -1)
            {
                // DefaultMaterialStoryID is a story index; story i uses slot i + 1 (slot 0 is the
                // outside material), clamped to the last slot as the dialog shows it. Every story
                // slot other than the default one is replaced, including the last.
                int defaultSlot = Math.Min(props.DefaultMaterialStoryID + 1, props.Materials.Count - 1);
                for (int i = 1; i < props.Materials.Count; i++)
                {
                    if (i != defaultSlot)
                    {
                        // The replaced material is disposed before the clone takes its place.
                        props.Materials[i].Dispose();
                        var newmat = (AECMaterial)props.Materials[defaultSlot].Clone();
                        newmat.LoadVisuMaterial();
                        props.Materials[i] = newmat;
                    }
                }
                props.DefaultMaterialStoryID = -1;
            }

            // Update visu materials
            foreach (var m in props.Materials)
            {
                ((AECMaterial)m).UpdateVisuMaterials(visualizationMaterials);
            }

            // Update visiualization?
            if (eventArgs == null || eventArgs.EventArgs == null)
            {
                UpdateHeightAndAssignedStories();

                // Recreate visualization object
                visualizationObject = CreateVisualizationObject();
                return;
            }

            switch (eventArgs.EventArgs.Reason)
            {
                case DialogChangeReason.ObjectChanged:
                    // Update visualization object
                    UpdateVisualizationObject();
                    break;

                // Reshaping changes only the geometry, so stories and height are not recalculated.
                case DialogChangeReason.ObjectReshaped:
                    ConstructSolidGeometry();

                    // Recreate visualization object
                    visualizationObject = CreateVisualizationObject();
                    break;
            }
        }

        /// <summary>
        /// Fill view with 2D geometry.
        /// </summary>
        /// <param name="viewMan">
        /// View man description.
        /// </param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            var props = Props;
            if (props == null)
                return;

            Vector3 pos = transformation.ExtractTranslate();

            // Floor plan view
            if (viewMan is ViewManTopView)
            {
                // Insert diagonal cross into faces list
                viewMan.InsertPoint(this, pos, MarkerProperties.Default, V2DObjectBehaviorFlags.Default);

                // Use symbols from properties if assigned
                if (props.Symbol != null && props.UseSymbol)
                {
                    // Clone the source v2d symboles of the convex
                    var v2dObjects = new V2DObjectList(props.Symbol);

                    // Calculate location bounding box
                    V2DBoundingBox wbb = v2dObjects.GetBoundingBox();

                    // Scaling factors
                    if (wbb.Width > 0 && wbb.Height > 0)
                    {
                        // The symbol is stretched so its bounding box matches the chimney width
                        // and depth. Symbols with zero width or height are not drawn.
                        double scaleX = props.Width / wbb.Width;
                        double scaleY = props.Depth / wbb.Height;

                        // Create translation matrix for scaled convex
                        var mat = Matrix4.Scaling(scaleX, scaleY, 1.0);

                        // Transform cloned symbols
                        foreach (V2DObject o in v2dObjects)
                        {
                            // First scale, after that rotate and translate
                            o.Transform(mat);
                            // Scale is applied before the transformation so that the rotation does
                            // not distort the scaling axes.
                            o.Transform(transformation.Matrix);

                            // Store clone in view man
                            viewMan.InsertV2DObject(this, o);
                        }
                    }

                    // Abort here, quit method
                    return;
                }

                HatchFillProperties hfp = new HatchFillProperties(HatchFillProperties.Default);

                LineProperties lp = props.LineProps;

                // OPTIONAL: if copy created with permission, create own draw props and own hatch properties
                if (DrawCustom)
                {
                    // Create personalized draw properties and hatch properties
                    CreateCustomDrawProps(ref lp, ref hfp);
                }
                else
                {
                    // Default hatch properties
                    hfp = HatchFillProperties.Default;
                }

                // Add graphical representation
                InsertSolid2DRep(viewMan, lp, hfp);
            }

            // Section view
            else if (viewMan is ViewManSection)
            {
                // Set line segment
                viewMan.InsertLineSegment(this, pos, new Vector3(pos.x, pos.y, props.Height), LineProperties.Default, V2DObjectBehaviorFlags.Default);

                InsertSolid2DRep(viewMan, props.LineProps, HatchFillProperties.Empty);
            }
        }
        /// <summary>
        /// Gets polygon of outer border for applied view type.
        /// </summary>
        /// <param name="viewMan">
        /// ViewMan object.
        /// </param>
        /// <returns>
        /// Polygon two-dimensional.
        /// </returns>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // Use standard for floorplan
            if (viewMan == null || viewMan is ViewManTopView)
            {
                var props = Props;

                // Calculate polygon
                var poly3 = GetPoly3D(props);
                if (poly3 != null)
                    return new Poly2(poly3, Util.AxisType.XY);
            }

            return base.GetPoly2D(viewMan);
        }

        /// <summary>
        /// Clones the object.
        /// </summary>
        /// <returns>
        /// A clone of this instance.
        /// </returns>
        public override object Clone()
        {
            // A clone gets a new guid, so it is a separate document object. It keeps the assigned
            // story.
            var clone = new BaseChimney(this)
            {
                objectGuid = Guid.NewGuid(),
                assignedStory = assignedStory
            };

            return clone;
        }

        /// <summary>
        /// Clones the base object for using as undo object.
        /// Only new and delete modifications requires cloning undo objects.
        /// </summary>
        /// <returns>
        /// Cloned object as an BaseObject.
        /// </returns>
        public override object CloneUndo()
        {
            // New instance
            return new BaseChimney(this);
        }

        /// <summary>
        /// Retrieves if the object could be modified.
        /// </summary>
        /// <param name="modification">
        /// Specification of the modification.
        /// </param>
        /// <returns>
        /// True if modification is allowed, false otherwise.
        /// </returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // Point, line and area edits are refused; only whole-object changes are allowed.
            if (FlagSet.AnyFlagsSet(modification, Modifications.MoveVertex | Modifications.MoveVertex | Modifications.MoveVertex))
                return false;

            return true;
        }
        /// <summary>
        /// Retrieves the type name with letter case.
        /// </summary>
        /// <param name="nameCase">
        /// Type name case.
        /// </param>
        /// <returns>
        /// Type name as a string.
        /// </returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            if (nameCase == TypeNameCase.Configured)
                return ResourceHelper.GetString("strChimney");

            return base.GetTypeName(nameCase);
        }

        /// <summary>
        /// Reshapes object.
        /// </summary>
        /// <param name="reshapeData">
        /// Event data for reshaped objects.
        /// </param>
        /// <param name="createUndoEntry">
        /// Creation of an undo entry.
        /// </param>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            base.Reshape(reshapeData, createUndoEntry);

            if (reshapeData?.newGeo != null && reshapeData.oldGeo != null)
            {
                // New and old position
                if (reshapeData.newGeo is Vector3 newPos && reshapeData.oldGeo is Vector3 oldPos)
                {
                    transformation.Move(newPos - oldPos);
                    ConstructSolidGeometry();
                }
            }
        }

        /// <summary>
        /// Reconstructs dependant references.
        /// </summary>
        public override void OnReconstructReferences()
        {
            // Search guid of assigned story in document
            if (assignedStoryGuid == Guid.Empty || IsGroupObject)
            {
                assignedStory = null;
            }
            else
            {
                assignedStory = objectDocument.FindBaseObjectByGuid(assignedStoryGuid) as BStory;
            }

            // Search guid of roof assigned in document
            if (assignedRoofGuid == Guid.Empty)
            {
                assignedRoof = null;
            }
            else
            {
                assignedRoof = objectDocument.FindBaseObjectByGuid(assignedRoofGuid) as BaseRoof;
            }

            base.OnReconstructReferences();

            // Assign visu materials to properties object
            Props.Materials.UpdateVisuMaterials(visualizationMaterials);
        }

        /// <summary>
        /// Reconstructs dependant solid geometry.
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            base.OnReconstructSolidGeometry();

            ConstructSolidGeometry();
        }

        /// <summary>
        /// Deserialization finished event.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();

            // Roof objects are resolved only after deserialization, so the roof clip is repeated
            // here.
            ValidateAssignedRoofSolid();
        }

        #endregion Overrides BaseObject


        #region Overrides V2DObject

        /// <summary>
        /// Gets line properties (not changed outside).
        /// </summary>
        /// <value>
        /// The line properties.
        /// </value>
        public override LineProperties OrigLineProps
        {
            get { return Props.LineProps; }
        }

        #endregion Overrides V2DObject


        #region Overrides AECElement

        /// <summary>
        /// Gets the animation capable visualization object.
        /// </summary>
        /// <returns>
        /// An <see cref="ISceneNode"/> implementation to visualize this object.
        /// </returns>
        public override ISceneNode GetVisualizationObject()
        {
            // Prepare visualization object; should be called from toolclass
            bool updateRequired = visualizationObject == null;
            // The check is read before the base call, which creates the object, so geometry is
            // filled only on first creation.
            var ret = base.GetVisualizationObject();

            // Update visualization geometry
            if (updateRequired)
                UpdateVisualizationObject();

            return ret;
        }

        /// <summary>
        /// Update solid geometry.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            if (visualizationObject != null)
                DisposeVisualizationObject(false);

            ClearSolidGeometry();

            FacesPolys.Clear();

            var props = Props;
            if (props == null)
                return;

            // Construction starts at the assigned story and runs upward through every later story
            // of the building. Without a story there is exactly one pass, starting at index 0.
            int startIndex = assignedStory == null ? 0 : assignedStory.Building.Stories.IndexOf(assignedStory);
            // The end index is exclusive. Without a story, endIndex 1 gives a single segment.
            int endIndex = assignedStory == null ? 1 : assignedStory.Building.Stories.Count;

            double offs = 0;

            // Each pass builds one box-shaped segment per story. All segments go into the solids
            // list, and their heights are accumulated in offs.
            for (int j = startIndex; j < endIndex; j++)
            {
                // 2.8 is the segment height used when no story is assigned.
                // UpdateHeightAndAssignedStories uses the same value for the chimney height.
                var h = 2.8;
                if (assignedStory != null)
                    h = assignedStory.Building.Stories[j].Props.Height;

                // Stop once the heights already built exceed the chimney height, so no segment
                // starts above the top. After the first segment, a segment starting at the top
                // (offs == Height) is not built either.
                if (!(offs <= props.Height) || (j > startIndex && Util.NearZero(props.Height - offs)))
                    break;

                // The last story takes whatever height remains, so the stack ends exactly at
                // props.Height. Example: stories of 3.0 and 2.8 with Height 7.0 give segments of
                // 3.0 and 4.0. The top segment can therefore be taller or shorter than its story,
                // and negative if Height is below offs.
                if (j == endIndex - 1)
                    h = props.Height - offs;
                else if (props.FixedHeight && (props.Height < (offs + h)))
                    h = (props.Height - offs);

                // offs becomes the bottom of the next segment, measured from the assigned story's
                // level.
                offs += h;

                var resultBuilding = new Solid();

                // Get material id from properties; store brick tools
                var matID = 0;
                try
                {
                    // Get stories visual material
                    var matIndex = j + 1;

                    // Check index in case of index out of range
                    if (matIndex < 0 || matIndex >= props.Materials.Count)
                    {
                        matIndex = 0;
                        Logging.Log(this, nameof(ConstructSolidGeometry), "Materialindex out of range!", LoggingType.Warning);
                    }

                    matID = props.Materials[matIndex].VisuMaterialIndex;
                }
                catch (Exception e)
                {
                    Logging.Log(this, nameof(ConstructSolidGeometry), e.Message, LoggingType.Error);
                }

                // Create work building solid
                var outter = new Vector3(props.Width, props.Depth, h);

                // Create solid
                resultBuilding.Box(outter, matID, matID, matID);

                // Create flue
                var flue = new Solid();

                // Total width of all flues
                var flueArea = props.FluesCount * props.FlueDimension + (props.WithVentilation ? props.VentilationWidth : 0);

                // Number of wall pieces along x: one more than the number of openings.
                var compositions = 1 + props.FluesCount + (props.WithVentilation ? 1 : 0);
                // Equal wall thickness between and around the openings. Example: Width 1.0, 2
                // flues of 0.2 and a ventilation shaft of 0.1 give flueArea 0.5, compositions 4
                // and chimBoundary 0.125. This goes negative if the openings are wider than the
                // chimney.
                var chimBoundary = (props.Width - flueArea) / compositions;

                // All openings are centred in depth, leaving (Depth − FlueDimension) / 2 of wall
                // in front and behind.
                double y = (props.Depth - props.FlueDimension) / 2.0;
                var x = chimBoundary;

                // The ventilation shaft sits first, after one wall thickness, and uses the flue
                // dimension as its depth. Its material ids are j + 1, not matID.
                if (props.WithVentilation)
                {
                    flue.Box(new Vector3(props.VentilationWidth, props.FlueDimension, h), j + 1, j + 1, j + 1);
                    flue.Translate(x, y, DefaultOpeningExtrudeFaces);
                    resultBuilding = Solid.Difference(resultBuilding, flue);
                    // Flues following the shaft start at 2 × chimBoundary + VentilationWidth.
                    x = 2.0 * chimBoundary + props.VentilationWidth;
                }

                // Each flue is cut in turn. After each one, x advances by one wall thickness plus
                // one flue width.
                for (int i = 0; i < props.FluesCount; i++)
                {
                    flue = new Solid();
                    flue.Box(new Vector3(props.FlueDimension, props.FlueDimension, h), matID, matID, matID);
                    flue.Translate(x, y, DefaultOpeningExtrudeFaces);
                    resultBuilding = Solid.Difference(resultBuilding, flue);
                    x += chimBoundary + props.FlueDimension;
                }

                // Set texture matrix
                resultBuilding.TextureMatrixInverted = new Matrix34(new Vector3(), new Vector3(props.Width, 0, 0), true);

                // Move along the story offset
                resultBuilding.Translate(-0.5 * props.Width, -0.5 * props.Depth, assignedStory != null && j > 0 ? assignedStory.Building.Stories[j].Level - assignedStory.Building.Stories[startIndex].Level : 0);

                // Transform solid
                resultBuilding.Transform(transformation.Matrix);

                // Store solid
                solids.Add(resultBuilding);
            }

            // Height is overwritten with the sum of the built segment heights. Normally this
            // equals the previous Height. It is lower when stories run out before the top is
            // reached; with stories of 3.0 and 2.8 only, Height 7.0 stays 7.0 because the last
            // story takes the remainder.
            props.Height = offs;

            // Update anchor points and measurable intersection lines
            UpdateAnchorPoints();
            UpdateMeasurableIntersections();
        }

        /// <summary>
        /// Is handled by IsAECManagerIntersection and not per element instance.
        /// </summary>
        /// <returns>True to indicate that BooleanUnion ist based on intersecting collections from within the AECManager.</returns>
        public override bool IsHandledByAECManagerIntersection()
        {
            return true;
        }

        /// <summary>
        /// Calls automatic transferring of object into story manually.
        /// </summary>
        /// <returns>Always false</returns>
        public override bool TransferToNewStory()
        {
            return false;
        }

        /// <summary>
        /// Called when new story object was inserted to document.
        /// </summary>
        /// <param name="story">
        /// A reference to the newly assigned BStory instance.
        /// </param>
        /// <param name="offset">
        /// The height offset from this object to the level specified by the assigned BStory instance.
        /// </param>
        public override void OnNewStoryInserted(BStory story, double offset)
        {
            // The element is removed from the views before its height changes and is inserted
            // again afterwards.
            Document.ViewManRemove(this, false);

            // Rearrange height and assigned stories
            UpdateHeightAndAssignedStories();

            Document.ViewManInsert(this, false);
        }

        public override void OnFoilChangedObject(BFoil sourceFoil, BFoil destinationFoil)
        {
            // Only AEC foils carry a story. The object moves to that story's level, and its height
            // and stories are recalculated between InitializeUpdate and FinalizeUpdate.
            if (destinationFoil is BFoilAEC foil)
            {
                var docObjects = new BaseObjectCollList
                {
                    this
                };

                // Special treatment of foil objects
                var oldObj = Document.InitializeUpdate(docObjects, string.Empty, false);

                // Change assigned story object
                assignedStory = foil.Story;

                var center = Transformation.Matrix.Origin;
                Transformation.MoveTo(center.x, center.y, assignedStory.Level);

                // Rearrange roof element
                UpdateHeightAndAssignedStories();

                Document.FinalizeUpdate(docObjects, oldObj);
            }
        }

        /// <summary>
        /// Rotates chimney by specified angle. Assigned reference roof is updated.
        /// </summary>
        /// <param name="center">
        /// Center of rotation.
        /// </param>
        /// <param name="axis">
        /// Rotation axis.
        /// </param>
        /// <param name="angle">
        /// Angle in radians.
        /// </param>
        /// <param name="createUndoEntry">
        /// Flag if undo entry should be created.
        /// </param>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            base.Rotate(center, axis, angle, createUndoEntry);

            // Update rotation property value; must be in bounds [0;2Pi); set value to BApdateProperty
            var scaling = new Vector3();
            var translation = new Vector3();
            var newRot = new Vector3();
            var shear = new Vector3();
            Matrix4.Decompose(transformation.Matrix, scaling, translation, newRot, shear);
            // Decompose may give an angle of 360° or more. One full turn is subtracted, so 370° is
            // stored as 10°.
            Props.Rotation = newRot.z < Util.DegreesToRadians(360) ? newRot.z : newRot.z - Util.DegreesToRadians(360);
        }

        /// <summary>
        /// Gets the data necessary to serialize a <see cref="BaseChimney"/> instance.
        /// </summary>
        /// <param name="info">
        /// The <see cref="SerializationInfo"/> instance that stores the values of an instance.
        /// </param>
        /// <param name="context">
        /// The source and destination of a particular <see cref="StreamingContext"/> as specified.
        /// </param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Always written as version 2, because "Roof" is always added below.
            ObjectVersion = 2;

            base.GetObjectData(info, context);

            // References are stored as guids, with Guid.Empty for none. OnReconstructReferences
            // resolves them again.
            info.AddValue("Story", assignedStory != null ? assignedStory.ObjectGuid : Guid.Empty);
            info.AddValue("Roof", assignedRoof != null ? assignedRoof.ObjectGuid : Guid.Empty);
        }

        #endregion Overrides AECElement


        #region IAnchorPointsProvider Members

        /// <inheritdoc/>
        public Vector3List AnchorPoints
        {
            get { return anchorPoints; }
        }

        /// <inheritdoc/>
        public bool IsObjectContainer
        {
            get { return false; }
        }

        #endregion IAnchorPointsProvider Members


        #region IMeasureIntersectionLinesProvider Members

        /// <inheritdoc/>
        public Line3List MeasureIntersectionLines
        {
            get { return measureIntersectionLines; }
        }

        #endregion IMeasureIntersectionLinesProvider Members


        #region IToggleOffsetAlternativesProvider Members

        /// <inheritdoc/>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
        {
            double w = Width;
            double d = Depth;

            // Toggle offsets are the four footprint corners relative to the centre. They are
            // offered only when width and depth are both non-zero.
            if (!Util.NearZero(w) && !Util.NearZero(d))
            {
                toggleOffsets.Add(new Vector3(-0.5 * w, -0.5 * d, 0));
                toggleOffsets.Add(new Vector3(0.5 * w, -0.5 * d, 0));
                toggleOffsets.Add(new Vector3(0.5 * w, 0.5 * d, 0));
                toggleOffsets.Add(new Vector3(-0.5 * w, 0.5 * d, 0));

                return true;
            }

            return false;
        }

        #endregion IToggleOffsetAlternativesProvider Members

        #region IAreaProvider Members

        /// <summary>
        /// Returns the contact area of chimney.
        /// </summary>
        /// <param name="options">Arguments to start an area calculation.</param>
        /// <returns>The area in square meters, ignoring possibly ventaliation or fires inside the chimney.</returns>
        public double GetArea(params object[] options)
        {
            // Without an AreaType option, the surface area is returned.
            var areaType = AreaType.SurfaceArea;

            if (options != null && options.Length > 0 && options[0] != null && (options[0] is AreaType))
                areaType = (AreaType)options[0];

            var area = 0.0;

            switch (areaType)
            {
                case AreaType.ContactArea:
                    // The footprint area, including the flue openings.
                    area = (Props.Width * Props.Depth);
                    break;

                case AreaType.SurfaceArea:
                    // Four side walls only, without top, bottom or openings. Example: 0.5 × 0.4
                    // with Height 6.0 gives 2 × 0.9 × 6.0 = 10.8.
                    area = 2.0 * (Props.Width + Props.Depth) * Props.Height;
                    break;
            }

            return area;
        }

        /// <inheritdoc/>
        public AreaResult GetAreaResult(params object[] options)
        {
            var areaType = AreaType.SurfaceArea;

            if (options != null && options.Length > 0 && options[0] != null && (options[0] is AreaType))
                areaType = (AreaType)options[0];

            var props = Props;
            if (props == null)
                return null;

            switch (areaType)
            {
                case AreaType.ContactArea:
                    var cp = new Poly3
                    {
                        Points = {
                            new Vector3(0, 0, 0),
                            new Vector3(0, props.Depth, 0),
                            new Vector3(props.Width, props.Depth, 0),
                            new Vector3(props.Width, 0, 0)
                        }
                    };

                    cp.Translate(-0.5 * props.Width, -0.5 * props.Depth, 0);
                    cp.Transform(transformation.Matrix);

                    return FormulaCreator.CreateAreaResult(new Poly3Ex(cp));

                case AreaType.SurfaceArea:
                    var tp = new Poly3();
                    tp.Points.Add(new Vector3(0, 0, 0));
                    tp.Points.Add(new Vector3(0, props.Depth, 0));
                    tp.Points.Add(new Vector3(props.Width, props.Depth, 0));
                    tp.Points.Add(new Vector3(props.Width, 0, 0));
                    tp.Translate(-0.5 * props.Width, -0.5 * props.Depth, 0);
                    tp.Transform(transformation.Matrix);

                    var bp = new Poly3ExList(4);
                    // Each side face joins a footprint edge to the same edge raised by Height; the
                    // last edge wraps to point 0.
                    for (int i = 0; i < 4; i++)
                    {
                        var j = i + 1;
                        if (j >= 4)
                            j = 0;

                        var w = new Poly3();
                        w.Points.Add(tp.Points[i]);
                        w.Points.Add(tp.Points[j]);
                        w.Points.Add(new Vector3(tp.Points[j].x, tp.Points[j].y, tp.Points[j].z + props.Height));
                        w.Points.Add(new Vector3(tp.Points[i].x, tp.Points[i].y, tp.Points[i].z + props.Height));

                        bp.Add(new Poly3Ex(w));
                    }

                    return FormulaCreator.CreateAreaResult(bp);

            }

            return null;
        }

        #endregion //  IAreaProvider Members

        #region IVolumeProvider Members

        /// <inheritdoc/>
        public double GetVolume(params object[] options)
        {
            // Get whether to draw chimney with roughly estimated volume
            var useRoughEstimation = true;

            if (options != null && options.Length > 0 && options[0] != null && (options[0] is bool))
                useRoughEstimation = (bool)options[0];

            if (useRoughEstimation)
            {
                return Depth * Width * Height;
            }
            else
            {
                // Create solids if not drawn
                if (solids.Count == 0)
                    ConstructSolidGeometry();

                // Merge solids
                var volume = 0.0;
                foreach (var solid in solids)
                {
                    volume += solid.Volume();
                }

                return volume;
            }
        }

        /// <inheritdoc/>
        public VolumeResult GetVolumeResult(params object[] options)
        {
            // Get whether to draw chimney with roughly estimated volume
            var useRoughEstimation = true;

            if (options != null && options.Length > 0 && options[0] != null && (options[0] is bool))
                useRoughEstimation = (bool)options[0];

            if (useRoughEstimation)
            {
                var domain = new Solid();
                // The box starts at its corner, so it is then centred like the segments.
                domain.Box(new Vector3(Width, Depth, Height));
                domain.Translate(-0.5 * Props.Width, -0.5 * Props.Depth, 0.0);
                domain.Transform(transformation.Matrix);

                return FormulaCreator.CreateVolumeResult(domain);
            }
            else
            {
                // Create solids if not drawn
                if (solids.Count == 0)
                    ConstructSolidGeometry();

                // Merge solids
                var combined = new Solid();
                foreach (var solid in solids)
                {
                    Solid.Merge(solid, combined);
                }

                return FormulaCreator.CreateVolumeResult(combined);
            }
        }

        #endregion //  IVolumeProvider Members

        #region IReshapeable Members

        /// <summary>
        /// Returns false, reshaping is not always done three-dimensional.
        /// </summary>
        public bool AlwaysReshape3D
        {
            get { return false; }
        }
        /// <summary>
        /// Gets 3D access to provide base of reshaping algorithm.
        ///
        /// Returns <see cref="Transformation"/> position in this implementation
        /// </summary>
        public IGeo3D GeometricData
        {
            get { return transformation.Matrix.Origin; }
        }
        /// <summary>
        /// Returns object's support plane to support reshaping process.
        /// </summary>
        public Plane ReshapePlane
        {
            get
            {
                // Local x-y-plane at current z-coordinate
                return new Plane(Vector3.unitZ, transformation.Matrix.Origin);
            }
        }
        /// <summary>
        /// Returns false, no specialized numeric reshape context-menu is provided.
        /// </summary>
        public bool IsReshapeableNumeric
        {
            get { return false; }
        }

        /// <summary>
        /// Gets the views in which reshaping is allowed; setting has no effect.
        /// </summary>
        public AllowedReshapeViews AllowedViews
        {
            get { return AllowedReshapeViews.TopView; }
            set { }
        }

        /// <summary>
        /// Returns false, resizing is not performed at once.
        /// </summary>
        public bool ResizeAtOnce
        {
            get { return false; }
        }

        /// <inheritdoc/>
        public bool IsModifiableBy(ReshapeModifications modification)
        {
            // Edge, plane and face-bounds reshapes are refused. Reshaping only moves the position
            // (see Reshape).
            if (FlagSet.AnyFlagsSet(modification, ReshapeModifications.EdgeModification | ReshapeModifications.PlaneModification | ReshapeModifications.FaceBoundsModification))
                return false;

            return true;
        }
        #endregion // IReshapeable Members

        #region Properties

        /// <summary>
        /// The properties assigned to this object.
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Data)]
        public BaseChimneyProperties Props => objectProps.GetTypedObject(typeof(BaseChimneyProperties)) as BaseChimneyProperties;

        /// <summary>
        /// Height of chimney in meters.
        /// </summary>
        public double Height
        {
            get { return Props.Height; }
            set { Props.Height = value; }
        }
        /// <summary>
        /// A reference to the assigned and intersecting roof element.
        /// </summary>
        public BaseRoof ParentRoof => assignedRoof;

        /// <summary>
        /// Width of chimney in meters.
        /// </summary>
        public double Width
        {
            get { return Props.Width; }
            set { Props.Width = value; }
        }

        /// <summary>
        /// Depth of chimney in meters.
        /// </summary>
        public double Depth
        {
            get { return Props.Depth; }
            set { Props.Depth = value; }
        }

        /// <summary>
        /// Gets clipping solid for correcting adjacent geometrie.
        /// </summary>
        /// <value>
        /// The clipping solid.
        /// </value>
        public Solid ClippingSolid
        {
            get
            {
                var clippingSolid = new Solid();

                var max = new Vector3(Props.Width, Props.Depth, Props.Height);

                clippingSolid.Box(max);
                // Same centring as the segments, so the box covers the whole chimney footprint and
                // height.
                clippingSolid.Translate(-0.5 * Props.Width, -0.5 * Props.Depth, 0.0);
                clippingSolid.Transform(transformation.Matrix);

                return clippingSolid;
            }
        }

        /// <summary>
        /// Returns the heigt of this chimney measured from the specified story level to the end of itself.
        /// </summary>
        /// <param name="story">The story which should serves as measuing level.</param>
        /// <returns>A value declaring the distance from the specified <paramref name="story"/> level to the height of this object. If the specified level exceeds the height of this object zero is returned.</returns>
        public double GetHeightInStory(BStory story)
        {
            var buildingBaseLevel = 0.0;
            if (assignedStory != null)
                buildingBaseLevel = assignedStory.Level;

            // Return original height if stories are equal
            if (assignedStory == story)
                return Height;

            // Height left above the given story's level, never below zero. Example: chimney at
            // level 0.0 with Height 8.0, story at 5.4: the result is 2.6. A story object equal to
            // the assigned one returns the full height. The story argument must not be null when
            // it differs from the assigned story.
            return Util.Max(Height - (story.Level - buildingBaseLevel), 0.0);
        }

        #endregion Properties


        #region Methods
        /// <summary>
        /// This clips the story segments against the roof cladding above. Afterwards the solids
        /// list holds the trimmed segments followed by one extra solid: the part cut away by the
        /// roof. It does nothing without an assigned roof.
        /// </summary>
        private void ValidateAssignedRoofSolid()
        {
            // Cut off roof parts above
            if (assignedRoof != null)
            {
                var unionSolid = new Solid();

                // Get new building as union
                foreach (var solid in solids)
                {
                    // All segments are unioned first, so the roof is clipped against a single
                    // body.
                    unionSolid = Solid.Union(unionSolid, solid);
                }

                // Store previous building
                var prevBuilding = solids.Copy();

                // Set new building as only
                solids = new SolidCollList();
                solids.Add(new Solid(unionSolid));

                // Get roof cladding top/outer from roof and near zero near chimney
                var roofCladding = new SolidCollList();
                roofCladding.Add(assignedRoof.GetRoofSolid(eRoofSolidTyp.AboveRaftersCladding, 0.0, true));
                // ClipAgainstSolids works on the solids list, which at this point holds only the
                // union. After this call, solids[0] is the union with the roof cladding removed.
                ClipAgainstSolids(roofCladding);

                // Create roof clip
                var clipRoof = Solid.Difference(unionSolid, solids[0]);
                clipRoof.TextureMatrixInverted = new Matrix34(new Vector3(), new Vector3(Props.Width, 0.0, 0.0), true);
                clipRoof.SetMaterialID(Props.Materials[0].VisuMaterialIndex);

                // Intersect roof solid with building
                var cross = new Solid(solids[0]);

                // Update buiding with intersections with previous stories
                solids = new SolidCollList();
                // Each original segment is cut down to the clipped body. The list keeps one entry
                // per story, in the same order, followed by the roof clip.
                for (int i = 0; i < prevBuilding.Count; i++)
                {
                    var buildingPart = Solid.Intersection(prevBuilding[i], cross);
                    solids.Add(buildingPart);
                }

                // Add roof clip
                solids.Add(clipRoof);
            }
        }

        private Poly3 GetPoly3D(BaseChimneyProperties props)
        {
            if (props == null)
                return null;

            // Create polygon of single floor
            var poly3 = Poly3.CreateShapeRectangular(props.Width, props.Depth);

            // Apply transformation
            poly3?.Transform(transformation.Matrix);

            return poly3;
        }
        private void UpdateAnchorPoints()
        {
            anchorPoints.Clear();

            // Set roughly in hulk
            var firstProj = Poly3.CreateShapeRectangular(Width, Depth);
            firstProj.Transform(transformation.Matrix);
            anchorPoints.AddRange(firstProj.Points);

            // Set roughly in hulk
            var secondProj = Poly3.CreateShapeRectangular(Width, Depth, Height);
            secondProj.Transform(transformation.Matrix);
            anchorPoints.AddRange(secondProj.Points);
        }
        private void UpdateMeasurableIntersections()
        {
            measureIntersectionLines.Clear();

            // Set roughly in hulk
            var firstProj = Poly3.CreateShapeRectangular(Width, Depth);
            firstProj.Transform(transformation.Matrix);
            var secondProj = Poly3.CreateShapeRectangular(Width, Depth, Height);
            secondProj.Transform(transformation.Matrix);
            measureIntersectionLines.AddRange(firstProj.GetEdges());
            measureIntersectionLines.AddRange(secondProj.GetEdges());

            // Vertical edges pair bottom and top corners with the same index.
            if (firstProj.PointCount == secondProj.PointCount)
            {
                for (int i = 0; i < firstProj.PointCount; i++)
                {
                    measureIntersectionLines.Add(new Line3(firstProj.Points[i], secondProj.Points[i]));
                }
            }
        }

        private BaseRoof FindOverlayingRoofStructure()
        {
            // Without a document, no roof can be searched.
            if (Document is null)
            {
                return null;
            }

            // Search in roof objects
            var env = AECManager.GetEnvironment(Document);
            var roofElements = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);

            Vector3 pos = transformation.ExtractTranslate();

            // The chimney footprint is axis-aligned around the position. The rotation is not
            // applied to this rectangle.
            var toProjectPoly = new Vector2List();
            toProjectPoly.Add(new Vector2(pos.x - (0.5 * Props.Width), pos.y - (0.5 * Props.Depth)));
            toProjectPoly.Add(new Vector2(pos.x + (0.5 * Props.Width), toProjectPoly[0].y));
            toProjectPoly.Add(new Vector2(toProjectPoly[1].x, pos.y + (0.5 * Props.Depth)));
            toProjectPoly.Add(new Vector2(toProjectPoly[0].x, toProjectPoly[2].y));
            var wall = new Poly2(toProjectPoly);

            foreach (BaseRoof roof in roofElements)
            {
                // Get bottom of roof
                var roofPolyList = roof.GetRoofPolygons(RoofLayerType.RoofConstructionBottom, true);

                var ownedChimney = Props;
                if (ownedChimney != null)
                {
                    foreach (var roofPoly in roofPolyList)
                    {
                        // Create polygon of bottom of roof
                        var bottomOfRoof = new Poly2(roofPoly, Util.AxisType.XY);

                        // Check for any corner point of projection within roof bounds
                        foreach (var toProjectPoint in wall.Points)
                        {
                            // The first roof containing any corner of the chimney footprint wins.
                            // Later roofs are not checked.
                            if (bottomOfRoof.IsPointInside(toProjectPoint))
                            {
                                // If not automatically brought in story and cladding size update, do it!
                                if (!ownedChimney.FixedHeight && roof.RoofProps != null && roof.RoofProps.CladdingProps != null && roof.RoofCladdingTop != null)
                                {
                                    // The top of the roof cladding, raised by half the ridge tile
                                    // diameter when ridge tiles are used. Example: a cladding
                                    // maximum of 5.0 with ridge tiles of 0.2 gives 5.1.
                                    var claddingTopHeight = roof.RoofCladdingTop.Max.z + (roof.RoofProps.CladdingProps.WithRidgeTiles ? (roof.RoofProps.CladdingProps.RidgeTilesDiameter / 2.0) : 0.0);
                                    // The height is measured from the assigned story's level: the
                                    // roof story's offset plus the cladding top plus the ridge
                                    // clearance. Example: roof story at 6.0, chimney story at 0.0,
                                    // cladding top 5.1 and RidgeHeight 0.5 give 11.6.
                                    ownedChimney.Height = roof.ParentStory.Level - assignedStory.Level + claddingTopHeight + ownedChimney.RidgeHeight;
                                }

                                return roof;
                            }
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Refreshes the story list, recalculates the height when it is not fixed, rebuilds the
        /// segments and then clips them against the roof. The roof clip needs the rebuilt segments,
        /// so ConstructSolidGeometry must run first.
        /// </summary>
        private void UpdateHeightAndAssignedStories()
        {
            var ownedChimney = Props;
            if (ownedChimney == null)
                return;

            if (Document != null && AECManager.GetEnvironment(Document) != null)
            {
                // storyGuids mirrors every story of the current building, in building order. It is
                // the input to UpdateMaterials.
                storyGuids.Clear();

                // Add guid of every story
                foreach (var story in AECManager.GetEnvironment(Document).CurrentBuilding.Stories)
                {
                    storyGuids.Add(story.ObjectGuid);
                }
            }

            // Adjust height to stories?
            if (!ownedChimney.FixedHeight)
            {
                if (assignedStory is null)
                {
                    ownedChimney.Height = 2.8;
                }
                else
                {
                    // Adjust height to stories
                    ownedChimney.UpdateMaterials(storyGuids);

                    // Update visu materials
                    ownedChimney.Materials.UpdateVisuMaterials(visualizationMaterials);

                    // FindOverlayingRoofStructure may itself set the height from the roof, when a
                    // roof covers the chimney.
                    assignedRoof = FindOverlayingRoofStructure();

                    // If roof is not available, calculate height of assigned stories
                    if (assignedRoof == null)
                    {
                        // Without a roof, the height is the sum of the assigned story and all
                        // stories above it. Example: assigned to the second of stories 3.0, 2.8
                        // and 2.6 gives 5.4.
                        ownedChimney.Height = 0.0;
                        for (int j = assignedStory.Building.Stories.IndexOf(assignedStory); j < assignedStory.Building.Stories.Count; j++)
                        {
                            ownedChimney.Height += assignedStory.Building.Stories[j].Props.Height;
                        }
                    }
                }
            }

            ConstructSolidGeometry();

            ValidateAssignedRoofSolid();
        }

        /// <summary>
        /// Recalculates the roof assignment.
        /// </summary>
        public void AssignWithRoof()
        {
            // if onetime initialization failed, then detach references to allow re-assigenment of maybe added roof after that happend
            assignedRoof = null;

            // References are dropped before the roof search, so a roof added later can be
            // attached.
            DetachReferences();

            // Asign with new roof
            assignedRoof = FindOverlayingRoofStructure();
            // The roof reference is added only once.
            if (ParentRoof != null && !ReferencedGuids.Contains(ParentRoof.ObjectGuid))
                AddReferenceTo(ParentRoof);
        }
        #endregion // Methods

        #region Event Handler methods
        protected override void OnBaseObjectNotification(Torvolio.CyCore.BaseObjectEventArgs eventArgs)
        {
            // Perform base notification on confirmed objects
            base.OnBaseObjectNotification(eventArgs);

            if (eventArgs.Sender is BaseRoof)
            {
                switch (eventArgs.Description)
                {
                    // A deleted roof detaches all references and clears the roof, so it is not
                    // used further.
                    case BaseObjectEventDescription.Deleted:
                        DetachReferences();
                        assignedRoof = null;
                        break;

                    case BaseObjectEventDescription.Changed:
                        ReAttachReferenceTo(eventArgs.Sender);
                        break;
                }
            }
        }

        /// <inheritdoc/>
        public override void UpdateModified(Torvolio.CyCore.BaseObjectEventArgs eventArgs)
        {
            base.UpdateModified(eventArgs);

            // Check reactive assignment
            if (!eventArgs.Reactive)
            {
                switch (eventArgs.Description)
                {
                    case BaseObjectEventDescription.Reshaped:
                        var bparent = ParentRoof;
                        if (bparent != null && bparent.IsTreeElement)
                        {
                            // The previous roof tree is updated, and also the new one if the
                            // assignment changed.
                            bparent.UpdateBough(bparent);
                            AssignWithRoof();
                            var newParent = ParentRoof;
                            if (newParent != null && bparent != newParent)
                                newParent.UpdateBough(newParent);
                        }
                        else if (bparent == null)
                        {
                            AssignWithRoof();
                            bparent = ParentRoof;
                            if (bparent != null && bparent.IsTreeElement)
                                bparent.UpdateBough(bparent);
                        }
                        break;

                    case BaseObjectEventDescription.Inserted:
                    case BaseObjectEventDescription.Deleted:
                    case BaseObjectEventDescription.Taken:
                    case BaseObjectEventDescription.Free:
                        var parent = ParentRoof;
                        if (parent != null && parent.IsTreeElement)
                            parent.UpdateBough(parent);
                        break;
                }
            }
        }
        #endregion // Event Handler methods

        #region ISnapable Members
        public bool CheckValid(ISnapable otherSnabObject)
        {
            return true;
        }
        public SnapOptions SnapOptions => SnapOptions.VertexSnap;

        public Vector3List RestrictedDirs => null;

        public IGeo3D GetSnapGeo(ViewMan viewMan = null)
        {
            var polyToMove = Poly3.CreateShapeRectangular(Width, Depth);
            polyToMove.Transform(Transformation.Matrix);

            return polyToMove;
        }
        /// <inheritdoc/>
        public List<Type> IncludeSnapTypes => null;
        #endregion // ISnapable Members

        /// <summary>
        /// Restores <see cref="DisposableObject"/> Visu Meshes or Scene nodes after group serialization.
        /// </summary>
        /// <param name="parentGroup">
        /// The group which was re-initialized from this <see cref="DisposableObject"/> instance.
        /// </param>
        public override void AfterGroupSerialization(BBaseObjectGroup parentGroup)
        {
            // Base..
            base.AfterGroupSerialization(parentGroup);

            ConstructSolidGeometry();
        }
        /// <summary>
        /// Mirrors the object relative to the specified local axis.
        /// </summary>
        /// <param name="center">
        /// The center of mirring axis.
        /// </param>
        /// <param name="axis">
        /// The direction of mirring axis.
        /// </param>
        /// <param name="createUndoEntry">
        /// Flag if undo entry should be created.
        /// </param>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            // Separate transformation matrix
            var scaling = new Vector3();
            var axisQuaternion = new Vector3();
            var eulers = new Vector3();
            var shear = new Vector3();
            // The transformation is split, so its translation can be mirrored separately while the
            // rotation is reversed.
            Matrix4.Decompose(transformation.Matrix, scaling, axisQuaternion, eulers, shear);

            // Mirror around axis through center and normal to floorplane
            var ax = new Line3(center, new Vector3(new Vector2(axis).PerpendicularedRight()));

            // Fetch quaternion from mirrored plane normal
            var mirroredQuat = new Vector3(axisQuaternion);
            mirroredQuat.Mirror(ax);

            // Quaternion of rotation about Z-axis
            var mirroredMat = new Matrix4();
            // The new matrix rotates by the negated z angle and moves to the mirrored position.
            // The result is a mirrored placement, not a reflected solid.
            mirroredMat.InitRotated(0.0, 0.0, -eulers.z);
            mirroredMat.PostTranslate(mirroredQuat);

            // Revert rotation and perform mirror
            Transform(transformation.Matrix.Inverse(), createUndoEntry);
            Transform(mirroredMat, createUndoEntry);

            #region Mirror texture transforms
            // Update rotation
            Matrix4.Decompose(transformation.Matrix, scaling, axisQuaternion, eulers, shear);

            // Fetch Mirrored texture transforms
            foreach (var t in Props.TextureTransformList)
            {
                // Mirror texture transform as well
                t.Mirror(new Plane(Vector3.unitX, Vector3.unitZ));
            }
            #endregion Mirror texture transforms
        }
    }
}
