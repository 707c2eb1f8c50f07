namespace Torvolio.PlugIns.PlanComposition.PlanChild
{
    #region Using Directives

    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.V2D;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.PrilaZo;
    using Torvolio.PlugIns.PlanComposition.Plan;

    #endregion

    /// <summary>
    /// 2D plan child showing a scaled view inside a plan
    /// </summary>
    [Serializable]
    public class BPlanChild2D : BPlanChild, ISnapable
    {
        #region Private Members

        private Vector3 viewPortMin = null;
        private Vector3 viewPortMax = null;
        private PlanChild2DProperties props2D;

        #endregion

        #region Constructors of Class BPlanChild2D

        /// <summary>
        /// Constructor for a new child-object
        /// </summary>
        /// <param name="doc">The owning document</param>
        /// <param name="p1">Insertion point one</param>
        /// <param name="p2">Insertion point two</param>
        /// <param name="viewMapPlan">Corresponding view map</param>
        public BPlanChild2D(Document doc, Vector3 p1, Vector3 p2,
            ViewMapPlan viewMapPlan)
            : this(doc, p1, p2, null, viewMapPlan)
        {
        }

        /// <summary>
        /// Constructor for a new child-object
        /// </summary>
        /// <param name="doc">The owning document</param>
        /// <param name="p1">Insertion point one</param>
        /// <param name="p2">Insertion point two</param>
        /// <param name="refViewMap">The reference viewmap</param>
        /// <param name="viewMapPlan">Corresponding view map</param>
        public BPlanChild2D(Document doc, Vector3 p1, Vector3 p2,
            IViewMap refViewMap, ViewMapPlan viewMapPlan)
            : base(doc, p1, p2, viewMapPlan)
        {
            // A null reference is allowed and yields a default top view. Any non-null reference
            // must be a 2D viewmap.
            if (refViewMap != null && !(refViewMap is ViewMap2D))
            {
                throw new BaseInvalidOperationException(
                    "The originating Viewmap of a 2D-Plan-Child has to " +
                    "be a ViewMap2D or derived thereof!");
            }

            // set props2D / obj one
            PlanChild2DProperties planProps2D = new PlanChild2DProperties();
            // The props need a back-reference to this child, and the props collection is filled
            // before InitByViewMap reads it.
            planProps2D.PlanChild = this;
            this.objectProps.Add(planProps2D);
            if (refViewMap != null && refViewMap.ViewFoil != null)
                this.refViewName = refViewMap.ViewFoil.ViewName;

            // set obj two
            ViewAECProperties viewProps = new ViewAECProperties(
                typeof(BPlanChild2D), 0);

            // Display settings are copied from the reference view when it has them. Otherwise
            // dialog defaults are used.
            ViewAECProperties refViewProps = null;
            if (refViewMap != null && refViewMap.ViewFoil != null)
            {
                refViewProps = refViewMap.ViewFoil.Properties.GetTypedObject(
                    typeof(ViewAECProperties)) as ViewAECProperties;
                if (refViewProps != null)
                {
                    viewProps.CopyValuesFrom(refViewProps);
                }
                else
                {
                    viewProps.ReadDefaults(new CyDialogDefaultsEventArgs(
                        viewProps, false));
                }
            }
            else
            {
                viewProps.ReadDefaults(new CyDialogDefaultsEventArgs(
                    viewProps, false));
            }

            // This must be added before InitByViewMap, which looks up these props to attach them
            // to the new foil.
            this.objectProps.Add(viewProps);

            // set child's viewman
            this.InitByViewMap(refViewMap as ViewMap2D);
        }

        /// <summary>
        /// Constructor fo a new object with a given childviewman
        /// </summary>
        /// <param name="doc">Document</param>
        /// <param name="childViewMan">Child ViewMan</param>
        /// <param name="viewMapPlan">Corresponding view map</param>
        /// <param name="p1">Start point</param>
        /// <param name="p2">End point</param>
        /// <param name="viewPortMin">Minimal 3D-point of viewport</param>
        /// <param name="viewPortMax">Maximal 3D-point of viewport</param>
        /// <param name="activeFoil">Active Foil of planchild</param>
        public BPlanChild2D(Document doc, ViewMan2D childViewMan,
            ViewMapPlan viewMapPlan, Vector3 p1, Vector3 p2,
            Vector3 viewPortMin, Vector3 viewPortMax,
            BFoil activeFoil)
            : base(doc, p1, p2, viewMapPlan)
        {
            // set obj one
            PlanChild2DProperties planProps2D = new PlanChild2DProperties();
            planProps2D.PlanChild = this;
            this.objectProps.Add(planProps2D);

            // set obj two
            ViewAECProperties viewProps = new ViewAECProperties(
                typeof(BPlanChild2D), 0);
            // When a child view manager is given, display settings always start from the dialog
            // defaults.
            viewProps.ReadDefaults(new CyDialogDefaultsEventArgs(
                viewProps, false));
            this.objectProps.Add(viewProps);

            // set child's viewman
            this.InitByChildViewMan2D(childViewMan, viewPortMin, viewPortMax, activeFoil);
        }

        /// <summary>
        /// Copy-Constructor
        /// </summary>
        /// <param name="source">Reference to source object</param>
        public BPlanChild2D(BPlanChild2D source)
            : base(source)
        {
            // The copy shares the source's viewport vectors rather than creating new ones.
            this.viewPortMin = source.viewPortMin;
            this.viewPortMax = source.viewPortMax;
        }

        /// <summary>
        /// Protected Constructor for Deserialization
        /// </summary>
        /// <param name="info">SerializationInfo</param>
        /// <param name="context">StreamingContext</param>
        protected BPlanChild2D(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // The keys match those written in GetObjectData.
            this.viewPortMin = (Vector3)info.GetValue("ViewPortMin", typeof(Vector3));
            this.viewPortMax = (Vector3)info.GetValue("ViewPortMax", typeof(Vector3));
        }

        #endregion

        #region Overloaded Methods of BaseObject

        /// <summary>
        /// Returns if current data can be modified with respect to 
        /// the expected modifications
        /// </summary>
        /// <param name="modifications">Combined modifications</param>
        /// <returns>Status</returns>
        public override bool IsMutableBy(Modifications modifications)
        {
            // No modification is accepted. Together with the empty Rotate, Mirror and Transform
            // overrides, this keeps the frame from being rotated, mirrored or transformed.
            return false;
        }

        /// <summary>
        /// Rotate the object around a given axis with the convenience of 
        /// selecting wether or not to create an undo entry
        /// </summary>
        /// <param name="center">Center of roation</param>
        /// <param name="axis">The axis about which to rotate</param>
        /// <param name="angle">Angle in radians</param>
        /// <param name="createUndoEntry">Wether or not to create an undo entry</param>
        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // do nothing
        }

        /// <summary>
        /// Mirror by a given arbitrary axis
        /// </summary>
        /// <param name="center">Center of rotation</param>
        /// <param name="axis">Mirror Axis</param>
        /// <param name="createUndoEntry">Wether or not to create an undo entry</param>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            // do nothing
        }

        /// <summary>
        /// Mirror at a plane
        /// </summary>
        /// <param name="plane">Plane</param>
        /// <param name="createUndoEntry">Wether or not to create an undo entry</param>
        public override void Mirror(Plane plane, bool createUndoEntry)
        {
            // do nothing
        }

        /// <summary>
        /// Transform the object using a given matrix
        /// </summary>
        /// <param name="matrix">4x4 Transformation matrix</param>
        /// <param name="createUndoEntry">Wether or not to create an undo entry</param>
        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            // do nothing
        }

        #endregion

        #region Overloaded Methods of BPlanChild

        /// <summary>
        /// Insert the 2d-rep of the current object to the given view man
        /// </summary>
        /// <param name="viewMan">Reference to view man</param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            ViewManPlan vmp = viewMan as ViewManPlan;
            // Only plan view managers draw the frame line. Other view managers get nothing.
            if (vmp == null)
                return;
            // A plan child must sit on a plan foil. Any other container is rejected before
            // drawing.
            if (!(this.Foil is BViewPlan))
            {
                throw new BaseInvalidOperationException(
                    "Plan-Childs are expected to be contained in BViewPlan-Foils!");
            }

            // construct line to add
            Line2 line2 = new Line2(new Vector2(
                vmp.WCtoViewManC(this.Corner1)), new Vector2(
                vmp.WCtoViewManC(this.Corner2)));
            // The frame is drawn as a line from p1 to p2, converted to plan viewman coordinates,
            // and is selectable.
            this.v2dPlanChild = new V2DPlanChild(
                line2, this.PlanChildProps.LineProps,
                V2DObjectBehaviorFlags.Selectable |
                V2DObjectBehaviorFlags.SupportObject |
                V2DObjectBehaviorFlags.Visible);
            // insert
            vmp.InsertV2DObject(this, this.v2dPlanChild);
        }

        /// <summary>
        /// Insert the 3d-rep of the current object to the given view man
        /// </summary>
        /// <param name="viewMan">Reference to view man</param>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            // do nothing
        }

        #endregion

        #region Overloaded Methods of ICloneable

        /// <summary>
        /// Clone current object
        /// </summary>
        /// <returns>Reference to cloned object</returns>
        public override object Clone()
        {
            // A regular clone gets a new GUID so it is a separate element in the document.
            return new BPlanChild2D(this) { objectGuid = Guid.NewGuid() };
        }

        /// <summary>
        /// Clone to create a copy for undo purposes
        /// </summary>
        /// <returns>Reference to cloned object</returns>
        public override object CloneUndo()
        {
            // The undo copy keeps the GUID so undo can restore it onto the same element.
            return new BPlanChild2D(this);
        }

        #endregion

        #region Overloaded Methods of BaseObject Descendents

        /// <summary>
        /// Retrieve a string corresponding to the name of the 
        /// current object-type
        /// </summary>
        /// <param name="nameCase">Case-Specification</param>
        /// <returns>The corresponding text</returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    return Torvolio.PlugIns.PlanComposition.ResourceHelper.GetString("strPlanChild2DSingular");

                case TypeNameCase.Plural:
                    return Torvolio.PlugIns.PlanComposition.ResourceHelper.GetString("strPlanChild2DPlural");

                case TypeNameCase.Genitive:
                    return Torvolio.PlugIns.PlanComposition.ResourceHelper.GetString("strPlanChild2DGenitive");

                default:
                    return base.GetTypeName(nameCase);
            }
        }

        #endregion

        #region Overloaded Methods of IGeo3D

        /// <summary>
        /// Retrieve a list with data needed to configure an object
        /// </summary>
        /// <param name="deepCopyDataObjects">Flag</param>
        /// <returns>Data</returns>
        public override IList GetDataFromObject(bool deepCopyDataObjects)
        {
            IList data = base.GetDataFromObject(deepCopyDataObjects);
            BasePropertiesCollList propList = data as BasePropertiesCollList;
            if (propList != null) // check plan-props
            {
                PlanChild2DProperties props2D = propList.GetTypedObject(
                    typeof(PlanChild2DProperties)) as PlanChild2DProperties;
                if (props2D != null)
                {
                    // fill dialog with additional 2d-part
                    if (this.viewMapChild != null)
                    {
                        ViewMan2D v2dMan = this.viewMapChild.ViewMan as ViewMan2D;
                        if (v2dMan != null)
                        {
                            // Dialog values are filled from the live child view manager rather
                            // than the stored props, so the dialog shows the current state.
                            props2D.Scale = v2dMan.Scale;
                            props2D.SectionView = false;
                            if (v2dMan is ViewManSection)
                                props2D.SectionView = true;
                            ViewMan2D.Representation2D rep2D = v2dMan.RepresentationFlags;
                            // Each flag counts as set only if its bit is present in the
                            // representation flags.
                            props2D.Exact3DObjects = ViewMan2D.Representation2D.Exact3D == (rep2D & ViewMan2D.Representation2D.Exact3D);
                            props2D.Contour3DObjects = ViewMan2D.Representation2D.Contour3D == (rep2D & ViewMan2D.Representation2D.Contour3D);
                            props2D.SectionHiddenLine = ViewMan2D.Representation2D.SectionHiddenLines == (rep2D & ViewMan2D.Representation2D.SectionHiddenLines);
                        }
                    }
                    // init new member
                    this.props2D = new PlanChild2DProperties(props2D);
                }
            }
            return data;
        }

        /// <summary>
        /// Follow up changes to 2d part
        /// </summary>
        /// <param name="eventArgs">Event Arguments</param>
        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            base.OnAppliedData(eventArgs);
            PlanChild2DProperties planProps2D = this.PlanChild2DProps;
            if (planProps2D != null && this.viewMapChild != null) // update
            {
                // transfer visual aspects of 2d dialog
                ViewMan2D v2dMan;
                v2dMan = this.viewMapChild.ViewMan as ViewMan2D;
                bool updateViewMap = false;
                if (v2dMan != null) // child-viewmap 
                {
                    // Exact comparison: any change to the scale value, however small, triggers a
                    // rebuild of the viewport.
                    if (v2dMan.Scale != planProps2D.Scale)
                    {   // scale changed
                        updateViewMap = true;
                        v2dMan.Scale = planProps2D.Scale;
                    }
                    // Each dialog option sets or clears only its own representation bit. All other
                    // bits in the flags are kept unchanged.
                    ViewMan2D.Representation2D rep2D = v2dMan.RepresentationFlags;
                    if (planProps2D.Exact3DObjects)
                    {
                        rep2D |= ViewMan2D.Representation2D.Exact3D;
                    }
                    else
                    {
                        rep2D &= ~ViewMan2D.Representation2D.Exact3D;
                    }
                    if (planProps2D.Contour3DObjects)
                    {
                        rep2D |= ViewMan2D.Representation2D.Contour3D;
                    }
                    else
                    {
                        rep2D &= ~ViewMan2D.Representation2D.Contour3D;
                    }
                    if (planProps2D.SectionHiddenLine)
                    {
                        rep2D |= ViewMan2D.Representation2D.SectionHiddenLines;
                    }
                    else
                    {
                        rep2D &= ~ViewMan2D.Representation2D.SectionHiddenLines;
                    }
                    v2dMan.RepresentationFlags = rep2D;
                }// end: child-viewmap processed
                // A full update is forced only when the snapshot taken for the dialog was not
                // fixed-scale and the applied value differs, i.e. when fixed scale has just been
                // switched on.
                if (this.props2D != null && !this.props2D.FixedScale)
                {
                    if (this.props2D.FixedScale != planProps2D.FixedScale)
                    {
                        updateViewMap = true;
                    }
                }
                // UpdateContent with the current corners recomputes the viewport for the new scale
                // or fixed-scale state, without an undo entry.
                if (updateViewMap) // update to new dimensions
                {
                    this.UpdateContent(this.Corner1, this.Corner2, false);
                }
            }
        }

        /// <summary>
        /// Undo and Redo put this child in the changed child's place: the view it shares with it takes its scale
        /// and its frame.
        /// </summary>
        /// <param name="eventArgs">Event Arguments</param>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            base.UpdateModified(eventArgs);
            if (eventArgs.Description == BaseObjectEventDescription.ObjectUndoInserted)
            {
                this.OnAppliedData(null);
                this.UpdateContent(this.Corner1, this.Corner2, false);
            }
        }

        /// <summary>
        /// This method is called after any insert, move and resize operation.
        /// Inserts the objects into their corresponding view menager,
        /// move or resize details will be handled inside and comes
        /// from the modified markers in the base-class
        /// </summary>
        /// <param name="initializeResult">Wether or not to initialize the result</param>
        public override void FinalizeUpdate(bool initializeResult)
        {
            base.FinalizeUpdate(initializeResult);

            // set as active plan-child
            viewMapPlan.ActivePlanChild = this;
        }

        /// <summary>
        /// Get the contents of the object in order to serialize
        /// </summary>
        /// <param name="info">SerializationInfo</param>
        /// <param name="context">StreamingContext</param>
        public override void GetObjectData(SerializationInfo info,
            StreamingContext context)
        {
            base.GetObjectData(info, context);
            //
            // store props (cast to BViewChild is ok)
            //
            ViewMapComp vpm2DC = viewMapChild as ViewMapComp;
            if (vpm2DC != null)
            {   // get viewport coordinates from viewmap 
                // The stored viewport is refreshed from the live viewmap before writing, so
                // panning done in the view is saved.
                vpm2DC.GetViewPort(this.viewPortMin, this.viewPortMax);
            }
            // These keys must match those read in the deserialization constructor.
            info.AddValue("ViewPortMin", viewPortMin, typeof(Vector3));
            info.AddValue("ViewPortMax", viewPortMax, typeof(Vector3));
        }

        /// <summary>
        /// retrieve the view on which the planchild will be shown
        /// </summary>
        /// <returns>viewFoil</returns>
        public BView GetViewFoil()
        {
            return this.ViewPlanChild;
        }

        /// <summary>
        /// Defines action to be taken after deserialization of an object is finished.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();
            //
            // check object props
            //
            ViewAECProperties viewAECProps =
                this.objectProps.GetTypedObject(
                typeof(ViewAECProperties)) as ViewAECProperties;
            // Files without ViewAECProperties get default ones here. This must happen before
            // InitFromDeserialization, which hands these props to the view foil.
            if (viewAECProps == null)
            {   // add missing properties
                viewAECProps = new ViewAECProperties(typeof(BPlanChild2D), 0);
                viewAECProps.ReadDefaults(new CyDialogDefaultsEventArgs(viewAECProps, false));
                this.objectProps.Add(viewAECProps);
            }
            //
            // restore viewmap
            //
            this.InitFromDeserialization();
            // reassign props
            this.PlanChild2DProps.PlanChild = this;
        }

        #endregion

        #region Public Accessors

        /// <summary>
        /// Retrieve props of planchild2d
        /// </summary>
        public PlanChild2DProperties PlanChild2DProps
        {
            get
            {
                return this.objectProps.GetTypedObject(
                    typeof(PlanChild2DProperties)) as PlanChild2DProperties;
            }
        }
        /// <summary>
        /// Check for fixed scale
        /// </summary>
        public bool FixedScale
        {
            get
            {
                PlanChild2DProperties planProps = this.PlanChild2DProps;
                // Missing props are treated as fixed scale.
                return planProps == null || planProps.FixedScale;
            }
        }

        #endregion

        #region Internal Methods

        /// <summary>
        /// Update the current object, including the representation of it 
        /// in 2d and 3d-view men.
        /// When initializing the 2d or 3d emenetn representation, use
        /// the object's finalize update method with true as parameter!
        /// </summary>
        /// <param name="p1">First point of line</param>
        /// <param name="p2">Second point of line</param>
        /// <param name="createUndoEntry">Wether or not to create an undo entry</param>
        internal override void UpdateContent(Vector3 p1, Vector3 p2, bool createUndoEntry)
        {
            #region Check Parameters

            if (p1 == null)
            {
                throw new BaseArgumentNullException("p1");
            }
            if (p2 == null)
            {
                throw new BaseArgumentNullException("p2");
            }
            //
            // cast to wc-min, wc-max
            //
            Vector3 wcMin = new Vector3(
                Math.Min(p1.x, p2.x), Math.Min(p1.y, p2.y), 0.0);
            Vector3 wcMax = new Vector3(
                Math.Max(p1.x, p2.x), Math.Max(p1.y, p2.y), 0.0);

            #endregion

            //
            // Keep Undo
            //
            if (createUndoEntry)
            {
                this.Document.DocUndoManager.AddElement(this);
            }

            // With a fixed scale, the frame size drives the viewport: changing the frame shows
            // more or less of the model at the same scale. Without it, only the frame corners are
            // stored and the viewport is left as is.
            if (this.FixedScale)
            {
                //
                // get datacasted viewmap
                //
                ViewMapComp vmpChild = this.viewMapChild as ViewMapComp;
                // Without a child viewmap or plan viewmap there is nothing to rescale. The method
                // returns here, and P1/P2 are then not updated either.
                if (vmpChild == null || this.viewMapPlan == null)
                {
                    return;
                }
                // get dc-points defining minimum and maximum
                Point dc1 = this.viewMapPlan.WCtoDC(wcMin);
                Point dc2 = this.viewMapPlan.WCtoDC(wcMax);
                Point dcMin = new Point(Util.Min(
                    dc1.X, dc2.X), Util.Min(dc1.Y, dc2.Y));
                Size dcSize = new Size(
                    Math.Abs(dc2.X - dc1.X), Math.Abs(dc2.Y - dc1.Y));
                Rectangle childRect = new Rectangle(dcMin, dcSize);
                //
                // as RefViewMap is null, recalculate new viewport
                //

                // first the parent-viewmans viewport
                Vector2 refVmPortMin;
                Vector2 refVmPortMax;
                vmpChild.ViewPortViewManC(out refVmPortMin, out refVmPortMax);
                Vector2 center = new Vector2(
                    Util.Min(refVmPortMin.x, refVmPortMax.x),
                    Util.Min(refVmPortMin.y, refVmPortMax.y));
                double width = Util.Abs(refVmPortMax.x - refVmPortMin.x);
                double height = Util.Abs(refVmPortMax.y - refVmPortMin.y);
                // The centre is the middle of the child's current viewport in viewman coordinates.
                // The frame is resized around that centre, so the visible middle of the view stays
                // put when the frame changes.
                center.x += width * .5;
                center.y += height * .5;

                // now use extents and factor to calculate viewportMin/Max
                width = Util.Abs(wcMax.x - wcMin.x);
                height = Util.Abs(wcMax.y - wcMin.y);
                double viewManScale = vmpChild.ViewMan2D.Scale;
                double basicScale = this.viewMapPlan.ViewMan2D.Scale;
                // The viewport size is the frame extent scaled by the ratio of child scale to plan
                // scale. For example, a 0.2 x 0.1 frame with child scale 100 and plan scale 1
                // gives a 20 x 10 viewport.
                width = (width * viewManScale) / basicScale;
                height = (height * viewManScale) / basicScale;


                // calculate viewport
                refVmPortMin.x = center.x - width * .5;
                refVmPortMin.y = center.y - height * .5;
                refVmPortMax.x = center.x + width * .5;
                refVmPortMax.y = center.y + height * .5;
                // keep attributes
                viewPortMin = new Vector3(refVmPortMin);
                viewPortMax = new Vector3(refVmPortMax);

                //
                // construct coord-transform according to child-viewman
                //
                ViewMap2D.CoordTrans coordTrans = new ViewMap2D.CoordTrans(childRect,
                    new Vector3(viewPortMin),
                    new Vector3(viewPortMax));
                //
                // transform viewport to parents world coordinates
                //
                viewPortMin = vmpChild.ViewMan2D.ViewManCtoWC(viewPortMin);
                viewPortMax = vmpChild.ViewMan2D.ViewManCtoWC(viewPortMax);

                //
                // Finally assign it to viewmap and update
                //
                vmpChild.SetViewPort(viewPortMin, viewPortMax);
                vmpChild.InitViewMap(coordTrans);
                //
                // ok finally it's done ...
                //
                PlanChildProps.P1 = wcMin;
                PlanChildProps.P2 = wcMax;
                vmpChild.UpdateView(ViewUpdateReason.ViewReset, vmpChild);
                return;
            }
            // else
            PlanChildProps.P1 = wcMin;
            PlanChildProps.P2 = wcMax;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Setup new object on the basis of a given reference viewmap
        /// </summary>
        /// <param name="refViewMap2D">BOttomFoil ReferenceViewMap</param>
        private void InitByViewMap(ViewMap2D refViewMap2D)
        {
            ViewMan2D refViewMan;
            BView refViewFoil = null;
            //
            // step 1, clone childviewman of reference or create standard
            // topview else.
            // After this the viewports of the reference and new viewmans
            // are the same
            if (refViewMap2D != null)
            {
                // The reference view manager is cloned so the child can change its scale and flags
                // without affecting the source view.
                refViewMan = refViewMap2D.ViewMan.Clone() as ViewMan2D;
                if (refViewMan == null)
                {
                    throw new BaseInvalidOperationException(
                        "Failed to clone reference viewmanager!");
                }
                refViewFoil = refViewMap2D.ViewFoil;
                // keep references
                Vector2 refVmPortMin, refVmPortMax;
                refViewMap2D.ViewPortViewManC(out refVmPortMin, out refVmPortMax);
                // The reference viewport is converted to world coordinates so the child starts by
                // showing the same area.
                this.viewPortMin = refViewMan.ViewManCtoWC(new Vector3(refVmPortMin));
                this.viewPortMax = refViewMan.ViewManCtoWC(new Vector3(refVmPortMax));
                // set reference printing foils and sequence
                // for addational printings from this manager
                refViewMan.PrintFoilSequence = refViewMap2D.ViewMan2D.PrintFoilSequence;
                refViewMan.UsePrintingSequence = refViewMap2D.ViewMan2D.UsePrintingSequence;
            }
            else // no reference, retrieve standard child viewmanager,
            {    // excluding ceilings
                // The default child view is a top view with ceilings excluded from its visibility.
                refViewMan = new ViewManTopView(this.Document, (Matrix4)null);
                refViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(
                    typeof(BaseCeiling));
                // The default viewport spans world coordinates -1 to 7 on x and y. A fixed-scale
                // child resizes it below.
                this.viewPortMin = new Vector3(-1.0, -1.0, 0.0);
                this.viewPortMax = new Vector3(7.0, 7.0, 0.0);
            }

            // step 2, create bview
            // get ref foil's storey's name
            string foilName = Torvolio.PlugIns.PlanComposition.ResourceHelper.GetString("strPlanChild")
                + " " + this.objectGuid.ToString();
            // create new ViewFoil using stories parent view
            BViewPlanChild newFoil =
                new BViewPlanChild(
                this.viewMapPlan.View, this.Document, foilName,
                new WorkingPlane(foilName), refViewFoil);
            // assign new planChild to viewPlanChild
            newFoil.PlanChild = this;
            ViewAECProperties vaecProps = this.Properties.GetTypedObject(typeof(
                ViewAECProperties)) as ViewAECProperties;

            // step 3, add foil, foil's style to document, BIM check
            if (vaecProps != null)
            {
                // Adding the props to the foil's collection may change DataIndex. The index is
                // saved and written back so the props keep the index they already had within this
                // element.
                int aecPropsIndex = vaecProps.DataIndex;
                newFoil.Properties.Add(vaecProps);
                vaecProps.DataIndex = aecPropsIndex;
            }

            // The foil and view manager are registered with the document before the viewmap is
            // built and objects are inserted into it.
            this.Document.AddFoil(newFoil, true);
            this.Document.AddViewMan(refViewMan);

            // setup viewMap
            Rectangle childRect = this.ChildRect;
            //
            // construct coord-transform according to child-viewman
            //
            ViewMapComp newViewChild = new ViewMapComp(
                this.viewMapPlan.View, refViewMan,
                this, childRect);

            // step 4, assign plan-views viewfoil to new viewmanchild
            newViewChild.ViewFoil = newFoil;

            this.viewMapChild = newViewChild;
            //
            // insert view objects from docunmt
            //
            refViewMan.InsertAllObjects();

            //
            // step 6, link to reference
            //
            if (refViewMap2D != null)
            {
                // If the reference's active foil is a 2D view foil, the child activates its own
                // new foil. Otherwise it keeps showing the reference's active foil, so the child
                // follows the same working layer as its source.
                if (refViewMap2D.ActiveFoil as BView2D != null)
                {   // if no 3d-view is currently active
                    newViewChild.ActiveFoil = newFoil;
                }
                else // apply 3d active foil
                {
                    newViewChild.ActiveFoil = refViewMap2D.ActiveFoil;
                }
            }
            else // no reference
            {
                // With no reference, the current story's foil is used, and the application's
                // active foil is the fallback.
                BEnvironment env = AECManager.GetEnvironment(this.Document);
                if (env != null && env.CurrentBuilding != null &&
                    env.CurrentBuilding.CurrentStory != null)
                {
                    newViewChild.ActiveFoil = env.CurrentBuilding.CurrentStory.CurrentFoil;
                }
                if (newViewChild.ActiveFoil == null)
                {
                    newViewChild.ActiveFoil = Application.ActiveFoil;
                }
            }
            //
            // Init ViewMap, by using the same coordinate system within
            // the viewport as defined by the original ViewMap.
            //
            ViewMap2D.CoordTrans coordTrans = new ViewMap2D.CoordTrans();
            // retrieve child's viewman's viewport "in viewman coords"
            Vector3 viewManCPMin = refViewMan.WCtoViewManC(this.viewPortMin);
            Vector3 viewManCPMax = refViewMan.WCtoViewManC(this.viewPortMax);
            coordTrans.Construct(childRect, viewManCPMin, viewManCPMax);
            //
            // initialize viewmap
            //
            newViewChild.InitViewMap(coordTrans);
            newViewChild.SetViewPort(this.viewPortMin, this.viewPortMax);
            //
            // update plan-child's geo-information to handle fixed scale-state
            //
            if (refViewMap2D == null && this.FixedScale)
            {
                // causes update of rect and viewport, see impl. above
                this.UpdateContent(this.Corner1, this.Corner2, false);
            }
        }

        /// <summary>
        /// Construct object by using given data, e.g. from im-/export
        /// </summary>
        /// <param name="viewMan2DChild">Reference to the view man of the object</param>
        /// <param name="viewPortMin">Minimal 3D-point of view port</param>
        /// <param name="viewPortMax">Maximal 3D-point of view port</param>
        /// <param name="activeFoil">The active foil of the child</param>	
        private void InitByChildViewMan2D(ViewMan2D viewMan2DChild,
            Vector3 viewPortMin, Vector3 viewPortMax,
            BFoil activeFoil)
        {
            // A child view manager is required. This path registers it directly instead of cloning
            // it.
            if (viewMan2DChild == null)
            {
                throw new BaseInvalidOperationException(
                    "Failed to clone reference viewmanager!");
            }
            //
            // step 2, create bview
            // get ref foil's storey's name
            string foilName = Torvolio.PlugIns.PlanComposition.ResourceHelper.GetString("strPlanChild")
                + " " + this.objectGuid.ToString();
            // The working plane passes through the origin, with the normal taken from the given
            // view manager's plane.
            WorkingPlane newViewPlane = new WorkingPlane(foilName, new Vector3(),
                viewMan2DChild.ViewPlane.Normal);

            // create new ViewFoil using stories parent view
            BViewPlanChild newFoil =
                new BViewPlanChild(
                this.viewMapPlan.View, this.Document, foilName,
                newViewPlane, null);
            // assign new planChild to viewPlanChild
            newFoil.PlanChild = this;
            ViewAECProperties vaecProps = this.Properties.GetTypedObject(typeof(
                ViewAECProperties)) as ViewAECProperties;

            // step 3, add foil, foil's style to document, BIM check
            if (vaecProps != null)
            {
                // The index is saved and restored around Add so joining the foil's collection does
                // not change DataIndex.
                int aecPropsIndex = vaecProps.DataIndex;
                newFoil.Properties.Add(vaecProps);
                vaecProps.DataIndex = aecPropsIndex;
            }

            this.Document.AddFoil(newFoil, true);
            this.Document.AddViewMan(viewMan2DChild);

            // setup viewMap
            Rectangle childRect = this.ChildRect;
            //
            // construct coord-transform according to child-viewman
            //
            ViewMapComp newViewChild = new ViewMapComp(
                this.viewMapPlan.View, viewMan2DChild,
                this, childRect);

            // step 4, assign plan-views viewfoil to new viewmanchild
            newViewChild.ViewFoil = newFoil;

            this.viewMapChild = newViewChild;
            //
            // insert view objects from document
            //
            viewMan2DChild.InsertAllObjects();

            //
            // step 6, link to reference
            //
            if (activeFoil != null && !(activeFoil is BView2D))
            {
                newViewChild.ActiveFoil = activeFoil;
            }
            else // set as new plan child
            {
                newViewChild.ActiveFoil = newFoil;
            }
            //
            // Init ViewMap, by using the same coordinate system within
            // the viewport as defined by the original ViewMap.
            //
            ViewMap2D.CoordTrans coordTrans = new ViewMap2D.CoordTrans();
            // retrieve child's viewman's viewport "in viewman coords"
            this.viewPortMin = new Vector3(viewPortMin);
            this.viewPortMax = new Vector3(viewPortMax);
            Vector3 viewManCPMin = viewMan2DChild.WCtoViewManC(viewPortMin);
            Vector3 viewManCPMax = viewMan2DChild.WCtoViewManC(viewPortMax);
            coordTrans.Construct(childRect, viewManCPMin, viewManCPMax);
            //
            // initialize viewmap
            //
            newViewChild.InitViewMap(coordTrans);
            newViewChild.SetViewPort(viewPortMin, viewPortMax);
            //
            // update plan-child's geo-information to handle fixed scale-state
            //
            this.UpdateContent(this.Corner1, this.Corner2, false);
        }

        /// <summary>
        /// Init a planchild using deserialization information
        /// </summary>
        private void InitFromDeserialization()
        {
            //
            // restore viewman of object
            //
            ViewMan2D viewMan2DChild = Document.ViewManContainer.GetByKey(
                this.viewManPlanChildGuid) as ViewMan2D;
            // The child view manager is looked up by its stored GUID. A missing or non-2D entry
            // makes loading fail.
            if (viewMan2DChild == null)
            {
                throw new BaseNullReferenceException(
                    "Wrong viewman-type occured during deserialization");
            }
            //
            // step 1, retrieve deserialized bview
            //

            BViewPlanChild newFoil = Document.FindBaseObjectByGuid(
                this.viewFoilGuid) as BViewPlanChild;
            if (newFoil == null)
            {
                throw new BaseNullReferenceException(
                    "ViewFoil-Object for PlanChild not found during deserialization");
            }
            // reassign RelView
            newFoil.PlanChild = this;
            newFoil.View = this.viewMapPlan.View;

            // step 2, add foil, foil's style to document, BIM check
            ViewAECProperties vaecProps = this.Properties.GetTypedObject(typeof(
                ViewAECProperties)) as ViewAECProperties;

            if (vaecProps != null)
            {
                // DataIndex is preserved across Add, as in the other init paths, so restored props
                // keep their stored index.
                int aecPropsIndex = vaecProps.DataIndex;
                newFoil.Properties.Add(vaecProps);
                vaecProps.DataIndex = aecPropsIndex;
            }

            // setup viewMap
            Rectangle childRect = this.ChildRect;
            //
            // construct coord-transform according to child-viewman
            //
            ViewMapComp newViewChild = new ViewMapComp(
                this.viewMapPlan.View, viewMan2DChild,
                this, childRect);

            // step 4, assign plan-views viewfoil to new viewmanchild
            newViewChild.ViewFoil = newFoil;

            this.viewMapChild = newViewChild;
            //
            // insert view objects from docunmt
            //
            viewMan2DChild.InsertAllObjects();
            // restore view man, plan child activefoil
            BFoil planChildActive = Document.FindBaseObjectByGuid(
                this.activeFoilGuid) as BFoil;
            // The fallback order for the active foil: graphics view managers use the child's own
            // foil; otherwise the current story foil, then the application's active foil. If none
            // is found, loading fails.
            if (planChildActive == null)
            {
                Logging.Log(this, "Failed to find Foil-Instance matching the activeFoilGuid");
                if (viewMan2DChild is ViewManGraphics)
                {
                    planChildActive = newFoil;
                }
                else
                {
                    //
                    // as fallback, use the aec environment`s current foil
                    //
                    BEnvironment env = AECManager.GetEnvironment(Document);
                    if (env != null && env.CurrentBuilding != null &&
                        env.CurrentBuilding.CurrentStory != null)
                    {
                        planChildActive = env.CurrentBuilding.CurrentStory.CurrentFoil;
                    }
                    if (planChildActive == null)
                    {   // no connection to application any more ...
                        planChildActive = Application.ActiveFoil;
                    }
                    if (planChildActive == null)
                    {
                        throw new BaseNullReferenceException(
                            "ActiveFoil-Object for PlanChild couldn't be set during deserialization");
                    }
                }
            }
            newViewChild.ActiveFoil = planChildActive;
            //
            // Init ViewMap, by using the same coordinate system within
            // the viewport as defined by the original ViewMap.
            //
            ViewMap2D.CoordTrans coordTrans = new ViewMap2D.CoordTrans();
            // retrieve child's viewman's viewport "in viewman coords"
            Vector3 viewManCPMin = viewMan2DChild.WCtoViewManC(this.viewPortMin);
            Vector3 viewManCPMax = viewMan2DChild.WCtoViewManC(this.viewPortMax);
            coordTrans.Construct(childRect, viewManCPMin, viewManCPMax);
            //
            // initialize viewmap
            //
            newViewChild.InitViewMap(coordTrans);
            newViewChild.SetViewPort(this.viewPortMin, this.viewPortMax);
        }

        #endregion

        #region ISnapable Interface

        /// <summary>
        /// Interface method used to check for valid snap points
        /// e.g. snap absolutely identical points or points being 
        /// congruent to local histories in multiple choice operations.
        /// </summary>
        /// <param name="otherSnabObject">Snapable instance to check for validity</param>
        /// <returns>Status</returns>
        public bool CheckValid(ISnapable otherSnabObject)
        {
            return true;
        }

        /// <summary>
        /// Retrieve snap options, regulating declaration status within
        /// multi classifications.
        /// </summary>
        /// <returns>Snap options</returns>
        public SnapOptions SnapOptions
        {
            get
            {
                // Snapping is offered on extents, interpolated points and perpendiculars of the
                // frame outline.
                return SnapOptions.OnExtents | SnapOptions.OnInterpolation |
                    SnapOptions.OnPerpendiculars;
            }
        }

        /// <summary>
        /// Retrieve list of restricted dirs during live constructions
        /// </summary>
        public Vector3List RestrictedDirs
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Interface method used to check for valid snap points
        /// e.g. snap absolutely identical points or points being 
        /// congruent to local histories in multiple choice operations.
        /// </summary>
        /// <param name="viewMan">View manager where to snap on, may be null</param>
        /// <returns>Snaping geometry for valid object</returns>
        public IGeo3D GetSnapGeo(ViewMan viewMan = null)
        {
            ViewMan2D v2dMan = viewMan as ViewMan2D;
            // Snap geometry exists only for 2D view managers. For null or other view managers this
            // returns null.
            if (v2dMan == null)
                return null;
            return new Poly3(GetPoly2D(v2dMan));
        }

        /// <summary>
        /// Interface method to retrieve additional snap types
        /// </summary>
        public List<Type> IncludeSnapTypes
        {
            get
            {
                return null;
            }
        }

        #endregion
    }
}
