using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Security.Permissions;
using Torvolio.CaltaRa.Elements.Support;
using Torvolio.CaltaRa.Model;

using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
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

namespace Torvolio.CaltaRa.Elements {
    /// <summary>
    /// Base support
    /// </summary>
    [Serializable]
    public class BaseSupport : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IAreaProvider, IVolumeProvider, IReshapeable, ISnapable, ICustomMirrorable {
        /// <summary>
        /// Type of support area
        /// </summary>
        public enum SupportAreaType {
            /// <summary>
            /// The contact area (the area of the footprint, which applies to loads) => Q_NSTR
            /// </summary>
            ContactArea = 0,

            /// <summary>
            /// The total surface of the support element => Q_AEC
            /// </summary>
            SurfaceArea,
            // The callers name these; each has its own value.
            ContactAreaWithRoom, Support,
            // 021 Quantities/QuantitiesVisualizerProperties.cs builds a support's two area kinds from these;
            // Visibilities/SupportVisibility.cs takes only ContactAreaWithRoom (kind 0) and SurfaceArea (kind 1).
            Loadbearing = ContactAreaWithRoom, NotLoadbearing = SurfaceArea,
        }
        /// <summary>
        /// Polygon representing the geometry of the support
        /// </summary>
        private Poly3 supportPoly;

        /// <summary>
        /// This solid contains the actual support shape.
        /// However, it is just for drawing the 2d-contour and can be not stored in file.  
        /// The output layout clipping is based on supportPoly but not on hullSolid
        /// </summary>
        private Solid hullSolid;

        /// <summary>
        /// Reference points
        /// </summary>
        private readonly Vector3List anchorPoints = new Vector3List();
        /// <summary>
        /// Lines for measuring intersection
        /// </summary>
        private readonly Line3List measureIntersectionLines = new Line3List();

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="doc"> The document</param>
        /// <param name="pos">The position</param>
        /// <param name="defaultProperties">The properties to be used</param>
        public BaseSupport(Document doc, Vector3 pos, BaseSupportProperties defaultProperties) : base(doc) {
            // first set all object properties (needed by ConstructSolidGeometry())
            BaseSupportProperties bsp = (BaseSupportProperties)defaultProperties.Clone();
            // The properties must be in objectProps before anything else runs, because
            // SupportProps (and so UpdateSupportPolygon and ConstructSolid) looks them up there.
            objectProps.Add(bsp);
            transformation.Move(pos);
            bsp.Materials.CloneOrInstantiateVisuMaterials();
            bsp.Material.UpdateVisuMaterials(visualizationMaterials);
            // The polygon has to exist before ConstructSolidGeometry, since ConstructSolid sweeps
            // supportPoly and would have nothing to extrude otherwise.
            UpdateSupportPolygon();
            ConstructSolidGeometry();
        }

        /// <summary>
        /// Constructor used by deserialization methods
        /// </summary>
        /// <param name="bsp">The object property</param>
        internal BaseSupport(BaseSupportProperties bsp) : base((Document)null) {
            objectProps.Add(bsp);
            bsp.Materials.InstantiateVisuMaterials(true);
            bsp.Material.UpdateVisuMaterials(visualizationMaterials);
            ConstructSolidGeometry();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="source">The base support to be copied</param>
        public BaseSupport(BaseSupport source)
            : base(source) {
            // The copy rebuilds its own footprint from the copied properties and transformation,
            // so moving or mirroring the copy does not touch the source's polygon.
            UpdateSupportPolygon();
        }

        /// <summary>
        /// Constructor used for deserialization
        /// </summary>
        /// <param name="info">The serialization info</param>
        /// <param name="context">The streaming context</param>
        protected BaseSupport(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context) {
            System.Runtime.Serialization.SerializationInfoEnumerator iter = info.GetEnumerator();
            while (iter.MoveNext()) {
                // A stored polygon wins. Enumeration stops here, so the file's footprint is used
                // as saved and not regenerated from the properties.
                if (iter.Name == "poly") {
                    supportPoly = (Poly3)info.GetValue("poly", typeof(Poly3));
                    return;
                }
                if (supportPoly == null) {
                    UpdateSupportPolygon();
                }
            }
        }

        /// <summary>
        /// Generates the support polygon
        /// </summary>
        private void UpdateSupportPolygon() {
            BaseSupportProperties supportProps = SupportProps;
            if (supportProps.SupportType == SupportType.Rectangular) {
                // The rectangle is centred on the local origin. For example, width 0.4 and depth
                // 0.3 give corners from (-0.2, -0.15) to (0.2, 0.15).
                Rect3 r3 = new Rect3(new Vector3(-0.5 * supportProps.Width, -0.5 * supportProps.Depth, 0), supportProps.Width, supportProps.Depth);
                supportPoly = r3.CreatePolygon();
            }
            else {
                // The ellipse radii are half of width and depth. A 0.6 by 0.4 footprint gives
                // radii 0.3 and 0.2 around the local origin.
                Ellipse2 ell2 = new Ellipse2(new Vector2(Vector2.zeroVector), 0.5* supportProps.Width, 0.5 * supportProps.Depth);
                supportPoly = new Poly3(ell2.Discretize());
            }
            // The shape is built in local coordinates and only then placed in the world by the
            // element transformation; the order matters.
            supportPoly.Transform(transformation.Matrix);
        }

        /// <summary>
        /// Get an item description
        /// </summary>
        public override string ItemDescription {
            get {
                // Dimensions are formatted with the unit at index 1 of the settings. If that unit
                // is missing, the generic description is used.
                Unit u = Application.Settings.Unit.Units[1];
                if (u != null) {
                    if (SupportProps.SupportType == SupportType.Rectangular) {
                        return string.Format("{0} ({1} x {2})", ResourceHelper.GetString("strSupportRect"), u.FormatValue(Width, false), u.FormatValue(Depth, false));
                    }
                    // For elliptical supports only the width is shown after the diameter sign.
                    return string.Format("{0} (Ø {1})", ResourceHelper.GetString("strSupportEllipse"), u.FormatValue(Width, false));
                }
                return base.ItemDescription;
            }
        }

        /// <summary>
        /// Checks whether this type of object is modifiable by the given modification. 
        /// </summary>
        /// <param name="modification"></param>
        /// <returns></returns>
        public override bool IsMutableBy(Modifications modification) {
            // Replace and ChangeCursor are refused; every other modification is allowed.
            if (FlagSet.AnyFlagsSet(modification, Modifications.Copy | Modifications.ChangeDrawingPriority)) {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Called after the object property was edited
        /// </summary>
        /// <param name="eventArgs">The data which have been applied</param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs) {
            base.OnAppliedData(eventArgs);

            // The support is allways located on the foil level!
            // Therfore we need to ensure the correct z-pos...
            // Actually, the level input fields in the dialogs (low level, Pos z) will be handled such that they are 
            // based on the foil plane.

            // In other words: these input fields are disabled, so this should happen only when the user drags the object
            Vector3 oldTranslation = base.Transformation.ExtractTranslate();
            // This snaps the base onto the active foil plane. For example, a translation z of 2.5
            // and a plane z of 3.0 move the element by +0.5. No undo entry is created for this
            // correction.
            Move(new Vector3(0, 0, -oldTranslation.z + Application.ActiveFoil.WorkingPlane.PlanePoint.z), false);

            BaseSupportProperties lp = SupportProps;
            if (lp == null) {
                return;
            }
            lp.Material.UpdateVisuMaterials(visualizationMaterials);
            
            // The story height is copied in before any rebuild below, so the new solid already
            // uses it. If no story is found, the height is kept as it was.
            if (lp.AutoHeight) {
                BStory story = AECManager.GetStoryFromFoil(objectDocument, objectFoil);
                if (story != null) {
                    lp.Height = story.Height;
                }
            }

            // Rebuild everything if no change details are available
            if (eventArgs == null || eventArgs.EventArgs == null) {
                UpdateSupportPolygon();
                ConstructSolidGeometry();
                visualizationObject = CreateVisualizationObject();
                return;
            }

            switch (eventArgs.EventArgs.Reason) {
                // If the style changed, just update it and return. The geometry has to remain the same
                case DialogChangeReason.Style: 
                case DialogChangeReason.Pen:
                case DialogChangeReason.VisualParamChanged: 
                case DialogChangeReason.MaterialChanged:
                case DialogChangeReason.Material: {
                        UpdateVisualizationObject();
                        break;
                    }
                // If the data changed, the geometry and the visualization object are rebuilt
                case DialogChangeReason.Data: {
                        ConstructSolidGeometry();
                        visualizationObject = CreateVisualizationObject();
                        break;
                    }
            }
        }

        /// <summary>
        /// Insert 2D representations in the active and visible foil
        /// </summary>
        /// <param name="viewMan">The current view manager</param>
        public override void Insert2DRep(ViewMan2D viewMan) {
            if (IsInvisibleByMutator()) {
                return;
            }
            Vector3 p = base.transformation.ExtractTranslate();

            // Top view
            if (viewMan is ViewManTopView) {
                // This marks the insertion point in plan.
                viewMan.InsertPoint(this, p, MarkerProperties.Default,
                    V2DObjectBehaviorFlags.Displayable);

                // Draw ellipse with reference points in the plan view
                if (SupportProps.SupportType == SupportType.Elliptical) {
                    // The elliptical footprint has no corners, so the four axis-end anchor points
                    // are drawn as well to give visible grips.
                    foreach (Vector3 pt in anchorPoints) {
                        viewMan.InsertPoint(this, pt, MarkerProperties.Default,
                                                    V2DObjectBehaviorFlags.Displayable);
                    }
                }
                LineProperties lp = SupportProps.LineProps;
                HatchFillProperties fp = SupportProps.Material.FillStyle;

                // Custom draw settings may replace the line and fill, which is why both are passed
                // by reference.
                CreateCustomDrawProps(ref lp, ref fp);
                InsertSolid2DRep(viewMan, lp, fp);
            }
            else {
                // Section view
                if (viewMan is ViewManSection) {
                    // This is a vertical reference line from the insertion point up to z = Height.
                    viewMan.InsertLineSegment(this, p, new Vector3(p.x, p.y, SupportProps.Height), LineProperties.Default, V2DObjectBehaviorFlags.Default);
                    InsertSolid2DRep(viewMan, SupportProps.LineProps, HatchFillProperties.Empty);
                }
            }
        }

        /// <summary>
        /// Gets the 2D-view of this object.
        /// </summary>
        /// <param name="viewMan">The current ViewManager.</param>
        /// <returns>The 2D-view as polyline.</returns>
        public override Poly2 GetPoly2D(ViewMan2D viewMan) {
            // A null view manager is handled like the plan view and returns the footprint outline.
            if (viewMan == null || viewMan is ViewManTopView) {
                Poly3 poly = GetSupportPoly(SupportProps);
                if(poly!=null) {
                    return new Poly2(poly, AxisType.Z);
                }
            }
            return base.GetPoly2D(viewMan);
        }

        /// <summary>
        /// Gets an independent copy of the object
        /// </summary>
        /// <returns>The object clone</returns>
        public override object Clone() {
            BaseSupport bs = new BaseSupport(this);
            // A clone is a new element and gets its own identity.
            bs.objectGuid = Guid.NewGuid();
            return bs;
        }

        /// <summary>
        /// Returns an independent copy of the element to be used for undo/redo operations
        /// </summary>
        /// <returns>The object clone</returns>
        public override object CloneUndo() {
            // The undo copy keeps the guid so undo and redo can match it to the same element.
            return new BaseSupport(this);
        }

        /// <summary>
        /// Gets the type name
        /// </summary>
        /// <param name="nameCase"></param>
        /// <returns></returns>
        public override string GetTypeName(TypeNameCase nameCase) {
            switch (nameCase) {

                case TypeNameCase.Singular: {
                        return ResourceHelper.GetString("strSupportSingular");
                    }

                case TypeNameCase.Plural: {
                        return ResourceHelper.GetString("strSupportPlural");
                    }

                case TypeNameCase.Genitive: {
                        return ResourceHelper.GetString("strSupportGenitive");
                    }

                default: {
                        return base.GetTypeName(nameCase);
                    }
            }
        }

        /// <summary>
        /// Defines the page dialog
        /// </summary>
        /// <param name="args">Data for building the page dialog</param>
        /// <returns>A list of empty (!) cyDialogElements, so that ZenlaFen can create the actual elements
        /// </returns>
        public override IList PreparePageDialog(CyDialogPageArgs args) {

            if (args == null) {
                return null;
            }
            if (SupportProps.SupportType == SupportType.Rectangular) {
                args.PageDialog.Text = ResourceHelper.GetString("strSupportRect");
            }
            else {
                args.PageDialog.Text = ResourceHelper.GetString("strSupportEllipse");
            }

            // Add global object dialog pages
            IList erg = this.AddDialogPages(args);

            // Needed for wall intersection works! Leave it!
            args.PageDialog.DataEventHandling = PageEventHandlingType.FullNotify;
            return erg;
        }

        #region IReshapeable Members

        /// <summary>
        /// Reshaping according to ReshapeInfo.
        /// </summary>
        /// <param name="reshapeData">Data for reshaping the object.</param>
        /// <param name="createUndoEntry">If true, then CreateUndoEntry() is called.</param>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry) {
            base.Reshape(reshapeData, createUndoEntry);
            // Only point-based reshapes are handled. The element is moved by the difference
            // between the new and old point, then the solid is rebuilt.
            if (reshapeData != null && reshapeData.newGeo != null && reshapeData.oldGeo != null) {
                Vector3 pNew = reshapeData.newGeo as Vector3;
                Vector3 pOld = reshapeData.oldGeo as Vector3;
                if (pNew != null && pOld != null) {
                    transformation.Move(pNew - pOld);
                    ConstructSolidGeometry();
                }
            }
        }
        #endregion

        /// <summary>
        /// Returns a list containing the original fill properties, which then can be modified due to CustomDrawProperties
        /// </summary>
        /// <returns>The original support fill properties</returns>
        public override List<HatchFillProperties> OrigFillProps {
            get {
                return new List<HatchFillProperties>() { SupportProps.Material.FillStyle };
            }
        }
        /// <summary>
        /// Returns the original support line properties, which then can be modified due to CustomDrawProperties
        /// </summary>
        public override LineProperties OrigLineProps {
            get {
                return SupportProps.LineProps;
            }
        }

        /// <summary>
        /// Gets the visualization object
        /// </summary>
        /// <returns></returns>
        public override ISceneNode GetVisualizationObject() {
            // This must be checked before the base call, because the base creates the object when
            // it is missing.
            bool objectUpdate = (visualizationObject == null);
            ISceneNode returnObject = base.GetVisualizationObject();
            if(objectUpdate) {
                UpdateVisualizationObject();
            }
            return returnObject;
        }

        /// <summary>
        /// Method to create the solid geometry
        /// </summary>
        public override void ConstructSolidGeometry() {
            // Old solids are cleared first. If no solid can be built, solids stays empty and the
            // anchor points, measure lines and hull are left as they were.
            base.ClearSolidGeometry();

            Solid s = ConstructSolid(false);

            if (s == null) {
                return;
            }

            // The material is attached to the solid so that material-dependent output and
            // quantities can read it.
            s.MaterialInfo = Material;
            solids.Add(s);
            CreateAnchorPoints();
            CreateIntersectionMeasurementLines();
            CreateHullSolid();
        }

        /// <summary>
        /// Check if this AECElement is handled by the AECManager IntersectionUpdate
        /// </summary>
        /// <returns>true if it is, else false</returns>
        public override bool IsHandledByAECManagerIntersection() {
            return true;
        }

        /// <summary>
        /// Called when the current active level (foil) plane changes.
        /// If AutoHeight is set, then the element height is updated depending on the positive or negative offset value between the stories. 
        /// </summary>
        /// <param name="story">Pointer to level (story)</param>
        /// <param name="offset">Offset in plan changes</param>
        public override void OnFoilLevelChanged(BStory story, double offset) {
            base.OnFoilLevelChanged(story, offset);
            if (SupportProps.AutoHeight) {
                // If the level shift is at least the story height, the height would drop to zero
                // or below. In that case auto height is switched off and the height is kept.
                if (offset >= story.Height) {
                    SupportProps.AutoHeight = false;
                }
                else {
                    // For example, a height of 3.0 and an offset of 0.5 give 2.5. The
                    // visualization is discarded so it is rebuilt with the new solid.
                    Height -= offset;
                    DisposeVisualizationObject(false);
                    ConstructSolidGeometry();
                }
            }
        }

        /// <summary>
        /// Called when the story height changes.
        /// If AutoHeight is set, then the element height is updated based on the resulting offset value.
        /// </summary>
        /// <param name="story">Pointer to BStory of relevant story</param>
        /// <param name="offset">Change in height - positive values indicate height growth, negative values indicate height loss.</param>
        public override void OnStoryHeightChanged(BStory story, double offset) {
            base.OnStoryHeightChanged(story, offset);
            if (SupportProps.AutoHeight) {
                // A positive offset grows the support and a negative one shrinks it; for example,
                // 2.8 + 0.2 = 3.0.
                Height += offset;
                DisposeVisualizationObject(false);
                ConstructSolidGeometry();
            }
        }

        /// <summary>
        /// Called when the reference to GCore objects might become invalid
        /// </summary>
        public override void OnReconstructReferences() {
            base.OnReconstructReferences();
            SupportProps.Material.UpdateVisuMaterials(visualizationMaterials);
        }
        /// <summary>
        /// Construct the solid geometry
        /// </summary>
        public override void OnReconstructSolidGeometry() {
            base.OnReconstructSolidGeometry();
            ConstructSolidGeometry();
        }

        #region IReshapeable Members

        /// <summary>
        /// Checks whether this type of object is modifiable by the given modification. Must be overriden by subclasses
        /// </summary>
        /// <param name="modification"></param>
        /// <returns></returns>
        public bool IsModifiableBy(ReshapeModifications modification) {
            // Formula editing and moving through reshape are refused; everything else is allowed.
            if (FlagSet.AnyFlagsSet(modification, ReshapeModifications.EditFormula | ReshapeModifications.Move)) {
                return false;
            }
            return true;
        }
        /// <summary>
        /// If true, then reshaping is not done in plan or section views, but always in 3D
        /// </summary>
        public bool AlwaysReshape3D {

            get {
                return false;
            }

        }


        /// <summary>
        /// Returns geometric data structure related for this object.
        /// Should not be changed by client.
        /// </summary>
        public IGeo3D GeometricData {

            get {
                return transformation.Matrix.Origin;
            }

        }

        /// <summary>
        /// Gets / sets plane in which the gizmo will be drawn; required for 3d views only
        /// </summary>
        public Plane ReshapePlane {

            get {
                return new Plane(Vector3.unitZ, transformation.Matrix.Origin);
            }

        }

        /// <summary>
        /// Returns true if numeric input is allowed in reshape mode
        /// </summary>
        public bool IsReshapeableNumeric {

            get {
                return false;
            }

        }
        /// <summary>
        /// Gets / sets AllowdgReshapeViews
        /// </summary>
        public AllowedReshapeViews AllowedViews {

            get {
                // The setter ignores its value, so reshaping is always limited to non-face views.
                return AllowedReshapeViews.NonFaceView;
            }

            // ReSharper disable ValueParameterNotUsed
            // ReSharper restore ValueParameterNotUsed
            set { }
        }

        /// <summary>
        /// Gets wheter resizing is done Directly or after confirmation by the user.
        /// </summary>
        public bool ResizeAtOnce {
            get {
                return false;
            }
        }

        #endregion

        #region IAnchorPointsProvider Members

        /// <summary>
        /// Returns a list of new created Grid Reference Points
        /// </summary>
        /// <returns>Referece points of the object</returns>
        public Vector3List AnchorPoints {
            get {
                return anchorPoints;
            }
        }

        #endregion

        /// <summary>
        /// Returns a value indicating whether this element is an object container or not.
        /// True will be returned if this element contains items and shall be stored recursively.
        /// </summary>
        public bool IsObjectContainer {
            get {
                return false;
            }
        }

        #region IMeasureIntersectionLinesProvider Members

        /// <summary>
        /// Gets a Line3List containing lines used for intersection measurement
        /// </summary>
        public Line3List MeasureIntersectionLines {
            get {
                return measureIntersectionLines;
            }
        }
        #endregion

        /// <summary>
        /// Add the toggle offsets
        /// </summary>
        /// <param name="toggleOffsets">The added list</param>
        /// <param name="modification">The modification mode</param>
        /// <returns></returns>
        public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification) {
            double w = Width;
            double d = Depth;
            // This adds the four footprint corners relative to the insertion point. Nothing is
            // added when width or depth is near zero, and false is returned.
            if (!Util.NearZero(w) && !Util.NearZero(d)) {
                toggleOffsets.Add(new Vector3(-0.5 * w, -0.5 * d, 0));
                toggleOffsets.Add(new Vector3(0.5 * w, -0.5 * d, 0));
                toggleOffsets.Add(new Vector3(0.5 * w, 0.5 * d, 0));
                toggleOffsets.Add(new Vector3(-0.5 * w, 0.5 * d, 0));
                return true;
            }
            return false;
        }

        #region Properties

        /// <summary>
        /// Gets / sets the support height
        /// </summary>
        public double Height {
            get {
                return SupportProps.Height;
            }
            set {
                SupportProps.Height = value;
            }
        }

        /// <summary>
        /// Gets / sets the support width
        /// </summary>
        public double Width {
            get {
                return SupportProps.Width;
            }
            set {
                SupportProps.Width = value;
            }
        }

        /// <summary>
        /// Gets / sets the support depth
        /// </summary>
        public double Depth {
            get {
                return SupportProps.Depth;
            }
            set {
                SupportProps.Depth = value; 
            }
        }
        /// <summary>
        /// Gets support properties
        /// </summary>
        [AssignableProperty(typeof(ResourceHelper), "strCommonProps", AssignablePropertyType.Common)]
        public BaseSupportProperties SupportProps {
            get {
                return objectProps.GetTypedObject(typeof(BaseSupportProperties)) as BaseSupportProperties;
            }
        }
        /// <summary>
        /// Gets material info
        /// </summary>
        public Materials.IAECMaterial Material {
            get {
                return SupportProps.Material;
            }
        }

        /// <summary>
        /// Get the supports solid geometry (when not available, it is be constructed)
        /// </summary>
        public Solid HullSolid {
            get {
                if (hullSolid == null) {
                    CreateHullSolid();
                }
                return hullSolid;
            }
        }

        #endregion

        #region IHasCustomMirror Members

        /// <summary>
        /// Checks whether snapping with the given object is valid
        /// </summary>
        /// <param name="otherSnabObject">The other snap object</param>
        /// <returns>Always true</returns>
        public bool CheckValid(ISnapable otherSnabObject) {
            return true;
        }

        /// <summary>
        /// Gets the snap options
        /// </summary>
        public SnapOptions SnapOptions {
            get {
                return SnapOptions.Geometry;
            }
        }

        /// <summary>
        /// Gets a vector list containing restricted directions
        /// </summary>
        public Vector3List RestrictedDirs {
            get {
                return null;
            }
        }

        /// <summary>
        /// Creates a Geometry for snapping
        /// </summary>
        /// <param name="viewMan">The active view manager</param>
        /// <returns>The geometry</returns>
        public IGeo3D GetSnapGeo(ViewMan viewMan = null) {
            // The snap geometry is always the bounding rectangle, even for elliptical supports.
            Poly3 poly = Poly3.CreateShapeRectangular(Width, Depth, 0);
            poly.Transform(Transformation.Matrix);
            return poly;
        }

        /// <summary>
        /// Gets a list containing the snap types that can be ignored
        /// </summary>
        public List<Type> IncludeSnapTypes {
            get {
                return null;
            }
        }

        /// <summary>
        /// Mirrors an object at a line axis
        /// </summary>
        /// <param name="axis">The axis</param>
        /// <param name="createUndoEntry">Flag, if an undo entry should be created</param>
        public void Mirror(Line3 axis, bool createUndoEntry) {
            Vector3 oldTranslation = Transformation.ExtractTranslate();
            Vector3 newTranslation = new Vector3(oldTranslation);
            newTranslation.Mirror(axis, true);
            // The footprint is mirrored directly, while the transformation receives only a
            // translation. The orientation of the local shape is therefore not mirrored.
            supportPoly.Mirror(axis);
            Matrix4 trafo = new Matrix4();
            trafo.InitTranslated(newTranslation - oldTranslation);
            Transform(trafo, createUndoEntry);
        }
        #endregion

        #region Serialization mechanism

        /// <summary>
        /// Serialisation method part of .NET ISerializable serialisation pattern
        /// </summary>
        /// <param name="info">The serialization info</param>
        /// <param name="context">The streaming context</param>
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) {
            base.GetObjectData(info, context);
            // The footprint is written under "poly", so loading can restore it without recomputing
            // it.
            info.AddValue("poly", supportPoly);
        }

        #endregion

        #region IBaseObject Members

        /// <summary>
        /// Move the current object
        /// </summary>
        /// <param name="translation">The translation vector</param>
        /// <param name="createUndoEntry">true if an undo entry should be created</param>
        public override void Move(Vector3 translation, bool createUndoEntry) {
            // The footprint lives in world coordinates and is not derived from the transformation
            // on the fly. It must be shifted together with the transformation to stay in sync.
            supportPoly.Translate(translation);
            base.Move(translation, createUndoEntry);
        }
        #endregion

        #region Geometry Methods
        /// <summary>
        /// Get the length (circumference of the footprint)
        /// </summary>
        /// <param name="options">The options</param>
        /// <returns>The length</returns>
        public double GetLength(params object[] options) {
            BaseSupportProperties supportProps = SupportProps;
            if (supportProps == null) {
                return 0;
            }
            double length = 0;
            switch (supportProps.SupportType) {
                case SupportType.Rectangular: {
                        // This is the rectangle perimeter; for example, 0.4 by 0.3 gives 2 × 0.7 =
                        // 1.4.
                        length = 2 * (supportProps.Width + supportProps.Depth);
                        break;
                    }
                case SupportType.Elliptical: {
                        Ellipse2 ell2 = new Ellipse2(Vector2.zeroVector, 0.5 * supportProps.Width, 0.5 * supportProps.Depth);
                        // This is the length of the discretized polygon, so the value depends on
                        // the discretization and not on an exact ellipse formula.
                        length = ell2.Discretize().Length;
                        break;
                    }
            }
            return length;
        }

        /// <summary>
        /// Get the length result (circumference of the footprint)
        /// </summary>
        /// <param name="options">The options</param>
        /// <returns>The length result</returns>
        public LengthResult GetLengthResult(params object[] options) {
            BaseSupportProperties supportProps = SupportProps;
            if (supportProps == null) {
                return null;
            }
            if (supportProps.SupportType == SupportType.Elliptical) {
                Ellipse2 ell2 = new Ellipse2(Vector2.zeroVector, 0.5 * supportProps.Width, 0.5 * supportProps.Depth);
                Poly3 ellipsePoly = new Poly3(ell2.Discretize(), 0);
                ellipsePoly.Transform(transformation.Matrix);
                return FormulaCreator.CreateLengthResult(ellipsePoly);
            }
            Poly3 poly = new Poly3();
            poly.Points.Add(new Vector3(0, 0, 0));
            poly.Points.Add(new Vector3(supportProps.Width, 0, 0));
            poly.Points.Add(new Vector3(supportProps.Width, supportProps.Depth, 0));
            poly.Points.Add(new Vector3(0, supportProps.Depth, 0));
            poly.Closed = true;
            // The rectangle is shifted so it is centred on the insertion point, like the
            // footprint.
            poly.Translate(-0.5 * supportProps.Width, -0.5 * supportProps.Depth, 0);
            poly.Transform(transformation.Matrix);
            return FormulaCreator.CreateLengthResult(poly);
        }

        /// <summary>
        /// Get the area
        /// </summary>
        /// <param name="options">The options specify the type of area (only if option[0] is of type SupportAreaType)</param>
        /// <returns>The area</returns>
        public double GetArea(params object[] options) {
            // SurfaceArea is the default when no option is given or the first option is not a
            // SupportAreaType.
            SupportAreaType areaType = SupportAreaType.SurfaceArea;
            if (options != null && options.Length > 0 && options[0] != null && options[0] is SupportAreaType) {
                areaType = (SupportAreaType)options[0];
            }
            BaseSupportProperties supportProps = SupportProps;
            if (supportProps == null) {
                return 0;
            }
            double sum = 0;
            switch (areaType) {
                case SupportAreaType.ContactArea: {
                        switch (supportProps.SupportType) {
                            case SupportType.Rectangular: {
                                    sum = supportProps.Width * supportProps.Depth;
                                    break;
                                }
                            case SupportType.Elliptical: {
                                    // This is the ellipse area π·a·b with a = w/2 and b = d/2. For
                                    // example, 0.6 by 0.4 gives about 0.188.
                                    sum = Math.PI * 0.25 * supportProps.Width * supportProps.Depth;
                                    break;
                                }
                        }
                        break;
                    }
                case SupportAreaType.SurfaceArea: {
                        switch (supportProps.SupportType) {
                            case SupportType.Rectangular: {
                                    // Only the side faces are counted, not top or bottom. For
                                    // example, 0.4 by 0.3 with height 3 gives 1.4 × 3 = 4.2.
                                    sum = 2 * (supportProps.Width + supportProps.Depth) * supportProps.Height;
                                    break;
                                }
                            case SupportType.Elliptical: {
                                    Ellipse2 ell2 = new Ellipse2(new Vector2(Vector2.zeroVector), 0.5 * supportProps.Width, 0.5 * supportProps.Depth);
                                    // This is the side area from the discretized perimeter times
                                    // the height. Top and bottom are excluded.
                                    sum = ell2.Discretize().Length * supportProps.Height;
                                    break;
                                }
                        }
                        break;
                    }
            }
            return sum;
        }

        /// <summary>
        /// Get the area result
        /// </summary>
        /// <param name="options">The options specify the type of area result (only if option[0] is of type SupportAreaType)</param>
        /// <returns>The area</returns>
        public AreaResult GetAreaResult(params object[] options) {
            SupportAreaType areaType = SupportAreaType.SurfaceArea;
            if (options != null && options.Length > 0 && options[0] != null && options[0] is SupportAreaType) {
                areaType = (SupportAreaType)options[0];
            }
            BaseSupportProperties supportProps = SupportProps;
            if (supportProps == null) {
                return null;
            }
            switch (areaType) {
                case SupportAreaType.ContactArea: {
                        Poly3 poly = GetSupportPoly(supportProps);
                        if (poly != null) {
                            return FormulaCreator.CreateAreaResult(new Poly3Ex(poly));
                        }
                        break;
                    }
                case SupportAreaType.SurfaceArea: {
                        switch (supportProps.SupportType) {
                            case SupportType.Rectangular: {
                                    // create an unclosed poly!!!
                                    Poly3 poly = new Poly3();
                                    poly.Points.Add(new Vector3(0, 0, 0));
                                    poly.Points.Add(new Vector3(0, supportProps.Depth, 0));
                                    poly.Points.Add(new Vector3(supportProps.Width, supportProps.Depth, 0));
                                    poly.Points.Add(new Vector3(supportProps.Width, 0, 0));
                                    poly.Translate(-0.5 * supportProps.Width, -0.5 * supportProps.Depth, 0);
                                    poly.Transform(Transformation.Matrix); 
                                    // One quad is built for each of the four side faces.
                                    Poly3ExList polyList = new Poly3ExList(4);
                                    for (int i = 0; i < 4; i++) {
                                        // The index wraps so that the last side runs from corner 3
                                        // back to corner 0.
                                        int k = i + 1;
                                        if (k >= 4) {
                                            k = 0;
                                        }
                                        Poly3 p = new Poly3();
                                        p.Points.Add(poly.Points[i]);
                                        p.Points.Add(poly.Points[k]);
                                        p.Points.Add(new Vector3(poly.Points[k].x, poly.Points[k].y, poly.Points[k].z + supportProps.Height));
                                        p.Points.Add(new Vector3(poly.Points[i].x, poly.Points[i].y, poly.Points[i].z + supportProps.Height));
                                        polyList.Add(new Poly3Ex(p));
                                    }
                                    return FormulaCreator.CreateAreaResult(polyList);
                                }
                            case SupportType.Elliptical: {
                                    Ellipse2 ell2 = new Ellipse2(new Vector2(Vector2.zeroVector), 0.5 * supportProps.Width, 0.5 * supportProps.Depth);
                                    Poly3 polyBottom = new Poly3(ell2.Discretize());
                                    Poly3ExList polyList = new Poly3ExList();
                                    foreach (Line3 e in polyBottom.GetEdges()) {
                                        // Each footprint edge becomes one vertical quad. Its top
                                        // edge is added in reverse so the quad outline runs around
                                        // without crossing itself.
                                        Poly3 s = new Poly3(new Vector3List(4), true);
                                        s.Points.Add(e.p1);
                                        s.Points.Add(e.p2);
                                        Line3 edgeTop = new Line3(e);
                                        edgeTop.Translate(0, 0, supportProps.Height);
                                        s.Points.Add(edgeTop.p2);
                                        s.Points.Add(edgeTop.p1);
                                        s.Transform(Transformation.Matrix);
                                        polyList.Add(new Poly3Ex(s));
                                    }


                                    return FormulaCreator.CreateAreaResult(polyList);
                                }
                        }
                        break;
                    }
            }
            return null;
        }

        /// <summary>
        /// Get the volume
        /// </summary>
        /// <param name="options">The options</param>
        /// <returns>The volume</returns>
        public double GetVolume(params object[] options) {
            // The solid is built on demand when no solid is present yet.
            if (solids == null || solids.Count == 0) {
                ConstructSolidGeometry();
            }
            double volume = 0;
            foreach (Solid s in Solids) {
                volume += s.Volume();
            }
            return volume;
        }

        /// <summary>
        /// Get the volume result
        /// </summary>
        /// <param name="options">The options</param>
        /// <returns>The volume result</returns>
        public VolumeResult GetVolumeResult(params object[] options) {
            if (solids == null || solids.Count == 0) {
                ConstructSolidGeometry();
            }
            if (solids == null || solids.Count == 0) {
                return null;
            }
            // Only the first solid is reported; ConstructSolidGeometry adds at most one.
            return FormulaCreator.CreateVolumeResult(solids[0]);
        }

        #endregion
        #region Private helper methods

        /// <summary> 
        /// Creates the support solid
        /// </summary>
        /// <param name="useConstructionHelper">Flag, if a construction helper should be created</param>
        private Solid ConstructSolid(bool useConstructionHelper) {

            Solid s = new Solid();

            BaseSupportProperties supportProps = SupportProps;
            if (supportProps == null) {
                return null;
            }
            int visuIndex = supportProps.Material.VisuMaterialIndex;

            // Face polygons from an earlier build are removed before sweeping.
            FacesPolys.Clear();

            //Ensure clockwise winding to get the bottom as rotational normal. 
            if (supportPoly.Winding == WindingRule.CounterClockwise) {
                supportPoly.Winding = WindingRule.Clockwise;
            }

            // The sweep works on a copy so the stored footprint is not altered by it.
            Poly3 poly = new Poly3(supportPoly);
            if (useConstructionHelper) {
                // The helper solid is swept without material indices; it is only used for hull
                // outlines.
                s.Sweep(poly, new Vector3(0, 0, Height));
            }
            else {
                s.Sweep(poly, new Vector3(0, 0, Height), visuIndex, visuIndex, visuIndex);
            }
            return s;
        }

        /// <summary>
        /// Create a representation of the outer contours of the support. This is used for clipping in the plan PDF output.
        /// </summary>
        private void CreateHullSolid() {

            // The previous hull is disposed before it is replaced.
            if (hullSolid != null) {
                hullSolid.Dispose();
            }

            hullSolid = ConstructSolid(true);
        }

        /// <summary>
        /// Returns the outer contours of the support
        /// </summary>
        /// <param name="supportProps">The support properties</param>
        /// <returns>The support poly</returns>
        private Poly3 GetSupportPoly(BaseSupportProperties supportProps) {
            if (supportProps == null) {
                return null;
            }
            Poly3 poly = null;
            switch (supportProps.SupportType) {
                case SupportType.Rectangular: {
                        poly = Poly3.CreateShapeRectangular(supportProps.Width, supportProps.Depth, 0);
                        break;
                    }
                case SupportType.Elliptical: {
                        Ellipse2 ell2 = new Ellipse2(new Vector2(Vector2.zeroVector), 0.5 * supportProps.Width, 0.5 * supportProps.Depth);
                        poly = new Poly3(ell2.Discretize());
                        break;
                    }
            }
            if (poly != null) {
                poly.Transform(Transformation.Matrix);
            }
            return poly;
        }

        /// <summary>
        /// Creates a list of reference points to locate the element in aec manager
        /// </summary>
        private bool CreateAnchorPoints() {
            anchorPoints.Clear();
            BaseSupportProperties supportProps = SupportProps;
            if (supportProps == null) {
                return false;
            }

            switch (supportProps.SupportType) {
                case SupportType.Rectangular: {
                        // There are eight anchor points: the four bottom corners, then the four
                        // top corners.
                        Poly3 bottomPoly = Poly3.CreateShapeRectangular(supportProps.Width, supportProps.Depth, 0);
                        bottomPoly.Transform(transformation.Matrix);
                        anchorPoints.AddRange(bottomPoly.Points);
                        Poly3 topPoly = Poly3.CreateShapeRectangular(supportProps.Width, supportProps.Depth, supportProps.Height);
                        topPoly.Transform(transformation.Matrix);
                        anchorPoints.AddRange(topPoly.Points);
                        break;
                    }
                case SupportType.Elliptical: {
                        // An ellipse has no corners, so its four axis ends are used, at the bottom
                        // and then at the top.
                        Poly3 poly = new Poly3();
                        poly.Points.Add(new Vector3(-0.5 * supportProps.Width, 0, 0));
                        poly.Points.Add(new Vector3(0, -0.5 * supportProps.Depth, 0));
                        poly.Points.Add(new Vector3(0.5 * supportProps.Width, 0, 0));
                        poly.Points.Add(new Vector3(0, 0.5 * supportProps.Depth, 0));
                        poly.Transform(transformation.Matrix);
                        anchorPoints.AddRange(poly.Points);
                        poly.Points.Clear();
                        poly.Points.Add(new Vector3(-0.5 * supportProps.Width, 0, supportProps.Height));
                        poly.Points.Add(new Vector3(0, -0.5 * supportProps.Depth, supportProps.Height));
                        poly.Points.Add(new Vector3(0.5 * supportProps.Width, 0, supportProps.Height));
                        poly.Points.Add(new Vector3(0, 0.5 * supportProps.Depth, supportProps.Height));
                        poly.Transform(transformation.Matrix);
                        anchorPoints.AddRange(poly.Points);
                        break;
                    }
            }
            return true;
        }
        /// <summary>
        /// Creates a list of snapping points for intersection measurement
        /// </summary>
        private bool CreateIntersectionMeasurementLines() {
            measureIntersectionLines.Clear();
            BaseSupportProperties supportProps = SupportProps;
            if (supportProps == null) {
                return false;
            }

            // The measure lines always use the bounding rectangle, also for elliptical supports.
            Poly3 bottomPoly = Poly3.CreateShapeRectangular(supportProps.Width, supportProps.Depth, 0);
            bottomPoly.Transform(transformation.Matrix);
            Poly3 topPoly = Poly3.CreateShapeRectangular(supportProps.Width, supportProps.Depth, supportProps.Height);
            topPoly.Transform(transformation.Matrix);

            measureIntersectionLines.AddRange(bottomPoly.GetEdges());
            measureIntersectionLines.AddRange(topPoly.GetEdges());
            // Vertical edges join bottom and top corners with the same index. Both rectangles are
            // built the same way, so the counts match.
            if (bottomPoly.PointCount == topPoly.PointCount) {
                for (int i = 0; i < bottomPoly.PointCount; i++) {
                    measureIntersectionLines.Add(new Line3(bottomPoly.Points[i], topPoly.Points[i]));
                }
            }
            return true;
        }
        #endregion
    }
}
