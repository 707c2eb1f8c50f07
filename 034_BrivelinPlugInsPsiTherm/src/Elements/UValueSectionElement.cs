/*
 * Models a U-value section marker: a line from startPoint to endPoint that 2D views draw as a
 * closed arrow polygon with a text label. ConstructSolidGeometry asks the attached
 * UValueSectionProperties for an arrow outline as long as the line, places it with a matrix built
 * from the two points, and caches it in poly. Insert2DRep, GetPoly2D and ResizeData read that
 * cache, and Insert2DRep and ResizeData build it when it is null. Move, Rotate, Mirror, Transform
 * and Resize change only the two points. Calc casts the line through superelement polygons and
 * boundary elements to fill the properties' layers, surface resistances and Fx choice, and then
 * has the properties compute the U-value.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct.Lib3D;
using FenviVan.MelvaTix.GeoTools;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Elements.Tools;
using Brivelin.PlugIns.PsiTherm.V2D;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
    /// <summary>
    /// The element serializes only its two points beyond what the base class writes; poly and
    /// txtProps are not serialized and are rebuilt when first needed.
    /// </summary>
    [Serializable()]
    public class UValueSectionElement : AECElement, ICloneable, System.Runtime.Serialization.ISerializable, IPsiThermElement , IResizableObject
    {
        #region member

        /// <summary>
        /// Raised only through NotifyParentFormHidingRequested.
        /// </summary>
        public event EventHandler<UValueSectionEventArgs> OnParentFormHiding;
        /// <summary>
        /// Stored as a BaseObject, but the ParentObj getter returns it only when it is a
        /// PsiDetailElement.
        /// </summary>
        private BaseObject parentObj;
        /// <summary>
        /// The constructors clone the incoming points, so the element starts with its own vectors.
        /// Move, Rotate and Transform change them in place, while Mirror swaps the two references.
        /// </summary>
        private Vector3 startPoint;
        private Vector3 endPoint;
        /// <summary>
        /// The cached arrow outline in world coordinates. It is null until ConstructSolidGeometry
        /// succeeds, and set back to null when that method fails.
        /// </summary>
        private Poly2 poly;
        /// <summary>
        /// Created on the first Insert2DRep call and reused after that; each call overwrites its
        /// Text and Angle.
        /// </summary>
        private TextProperties txtProps;
        /// <summary>
        /// Set to null by UpdateModified and by ConstructSolidGeometry.
        /// </summary>
        public Tool parentTool;
        public bool HideDialog;
        /// <summary>
        /// Color.Empty means normal drawing. Any other colour makes Insert2DRep draw the label from
        /// a copy of txtProps that carries this colour.
        /// </summary>
        private Color tempColor = Color.Empty;
        #endregion

        #region constructor


        /// <summary>
        /// The transformation is moved to the midpoint of p1 and p2, and ResizePlane uses its
        /// origin. A clone of properties is added to objectProps, so the caller's object is never
        /// shared. UValProps later finds that clone.
        /// </summary>
        public UValueSectionElement(Document doc, bool viewSpecific , Vector3 p1, Vector3 p2, UValueSectionProperties properties)
            : base(doc)
        {
            //copy vectors
            base.ObjectVersion = 1;
            // Cloning keeps later in-place edits such as Translate or RotateZ from changing the
            // caller's vectors.
            startPoint = p1.Clone() as Vector3;
            endPoint = p2.Clone() as Vector3;

            //set element position
            transformation.Move(p1.MidPoint(p2));

            //copy properties
            UValueSectionProperties propsCopy = (UValueSectionProperties)properties.Clone();

            //add properties
            int propsIndex = objectProps.Add(propsCopy);

            //view specific?
            objectViewSpecific = viewSpecific;

            this.DrawingPriority = 21;
        }

        /// <summary>
        /// Copy Constructor
        /// </summary>
        /// <param name="source"></param>
        public UValueSectionElement(UValueSectionElement source)
            : base(source)
        {
            //copy start, end
            startPoint = (Vector3)source.startPoint.Clone();
            // Only the two points are copied here. poly stays null, so the copy builds its outline
            // the first time it is drawn or resized.
            endPoint = (Vector3)source.endPoint.Clone();
        }

        /// <summary>
        /// Deserialization Constructor
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        protected UValueSectionElement(SerializationInfo info,
            StreamingContext context)
            : base(info, context)
        {
            // These keys must match the ones GetObjectData writes.
            startPoint = (Vector3)info.GetValue("StartPoint", typeof(Vector3));
            endPoint = (Vector3)info.GetValue("EndPoint", typeof(Vector3));
        }

        #endregion

        /// <summary>
        /// Property Parent Object
        /// </summary>
        public PsiDetailElement ParentObj
        {
            // Returns null when the stored parent is some other BaseObject type.
            get { return parentObj as PsiDetailElement; }
            set { parentObj = value; }
        }

        /// <summary>
        /// Tempcolor
        /// </summary>
        public Color TempColor
        {
            get { return tempColor; }
            set { tempColor = value; }
        }

        /// <summary>
        /// Returns if the object is mutable by a modification
        /// </summary>
        public override bool IsMutableBy(Modifications modification)
        {
            //is resizeable?
            if (FlagSet.AnyFlagsSet(modification, Modifications.Resized))
                return true;

            //is movable
            if (FlagSet.AnyFlagsSet(modification, Modifications.Move))
                return true;

            //deny rotating, mirroring and transforming
            if (FlagSet.AnyFlagsSet(modification, Modifications.Rotated | Modifications.Mirror | Modifications.Transform))
                return false;

            // The checks run in order, so any flag set that contains Resized or Move is accepted
            // even when it also holds Rotated, Mirror or Transform; for example, Move|Rotated
            // returns true at the Move check. Flags other than these five reach this line and are
            // accepted.
            return true;
        }

        /// <summary>
        /// Only drops the cached tool; the base implementation is not called.
        /// </summary>
        public override void UpdateModified(BaseObjectEventArgs eventArgs)
        {
            //tool löschen
            parentTool = null;
        }

        #region IResizable

        public bool CanDoModification(ResizeModifications modification)
        {
            // Every resize modification is accepted.
            return true;
        }

        public IGeo3D ResizeData
        {
            get
            {
                // Builds the outline on demand. If construction fails and poly stays null, callers
                // get null instead of geometry.
                if (poly == null) ConstructSolidGeometry();
                if (poly == null) return null;
                return new Poly3(poly, 0);
            }
        }

        public Plane ResizePlane
        {
            // The plane has a Z normal and passes through the transformation origin, which the
            // first constructor placed at the midpoint of the two points.
            get { return new Plane(Vector3.unitZ, transformation.Matrix.Origin); }
        }

        #endregion

        /// <summary>
        /// Called when this object changed
        /// </summary>
        /// <param name="resizeData"></param>
        /// <param name="createUndoEntry"></param>
        public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
        {
            // The base resize runs first, and then the points are taken from the new geometry.
            base.Resize(resizeData, createUndoEntry);

            try
            {
                Poly3 rPoly = resizeData.newGeo as Poly3;
                if (rPoly == null) return;

                // The new start and end points come from the Tag objects on the first two points
                // of the resized polygon. The method returns without a change when the geometry is
                // not a Poly3 or either Tag is not a Vector3.
                Vector3 v0 = rPoly.Points[0].Tag as Vector3;
                Vector3 v3 = rPoly.Points[1].Tag as Vector3;

                if (v0 == null) return;
                if (v3 == null) return;

                // CopyValuesFrom keeps the existing vector instances, so references already handed
                // out through StartPoint and EndPoint see the new values.
                startPoint.CopyValuesFrom(v0);
                endPoint.CopyValuesFrom(v3);

                // Rebuilds poly so that drawing and ResizeData match the new points.
                ConstructSolidGeometry();
            }
            catch (Exception Exc)
            {
                // Only the stack trace is logged, with no sender, and the exception is not
                // rethrown.
                Logging.Log(null, Exc.StackTrace, LoggingType.FATAL);
            }
        }

        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // The undo manager receives the element before the points are translated.
            if (createUndoEntry)
                this.Document.DocUndoManager.AddElement(this);

            //translate each
            startPoint.Translate(translation);
            endPoint.Translate(translation);
        }

        public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
        {
            // Rotation and mirroring both record a Transform-type undo entry under the same dialog
            // caption.
            if (createUndoEntry)
                this.Document.DocUndoManager.AddOneEntry(UndoManager.UndoType.Transform,
                                                         this,
                                                         ResourceHelper.GetString("DPUValueSectionEdit.UValueSectionHandle.Caption"));

            // Remeseh has to be triggered by the Document, so remove the object from the mesh
            this.Document.ViewManRemove(this, true);
            // RotateZ receives only the center and the angle; the axis parameter is not passed on.
            startPoint.RotateZ(center, angle);
            endPoint.RotateZ(center, angle);
            // Insert the object again to the mesh
            this.Document.ViewManInsert(this, true);
        }

        /// <summary>
        /// Called when the is mirrored
        /// </summary>
        /// <param name="createUndoEntry"></param>
        public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
        {
            //undo alle entries
            if (createUndoEntry)
                this.Document.DocUndoManager.AddOneEntry(UndoManager.UndoType.Transform,
                                                         this,
                                                         ResourceHelper.GetString("DPUValueSectionEdit.UValueSectionHandle.Caption"));

            Matrix4 mMat = new Matrix4();
            // Builds a mirror matrix from center and axis, which is then applied to both points in
            // place.
            mMat.InitMirrored(center, axis);

            // Remeseh has to be triggered by the Document, so remove the object from the mesh
            this.Document.ViewManRemove(this, true);

            //mirror each
            startPoint.Transform(mMat);
            endPoint.Transform(mMat);

            //swap start and end point
            Vector3 help = new Vector3(startPoint);
            // After the transform the two references are swapped. For example, if the mirror keeps
            // (0,0,0) fixed and sends (2,0,0) to (-2,0,0), a start of (0,0,0) and an end of
            // (2,0,0) become a start of (-2,0,0) and an end of (0,0,0), so the arrow still points
            // toward +x.
            startPoint = endPoint;
            endPoint = help;

            // Insert the object again to the mesh
            this.Document.ViewManInsert(this, true);
        }

        public override void Mirror(Plane plane, bool createUndoEntry)
        {
           
        }

        public override void Transform(Matrix4 matrix, bool createUndoEntry)
        {
            //transform each
            startPoint.Transform(matrix);
            // Both points are transformed in place, so references from StartPoint and EndPoint see
            // the result.
            endPoint.Transform(matrix);
        }

        private void Draw2DRepFake(ViewMan2D viewMan, LineProperties LP, FillProperties FP)
        {
            // Builds the view object from the cached poly with the given line and fill styles,
            // plus clones of the points and the section properties. The view manager then holds
            // it. Because the points are cloned, later edits to this element do not move an object
            // that is already drawn.
            V2DUValueSectionElement v2DUValueSectionElement = new V2DUValueSectionElement(poly, FP, LP,
                                                                                              V2DObjectBehaviorFlags.IsEnabled
                                                                                                | V2DObjectBehaviorFlags.IsRender
                                                                                                | V2DObjectBehaviorFlags.ShowBorder
                                                                                                | V2DObjectBehaviorFlags.VisisbleInFill
                                                                                               );

            v2DUValueSectionElement.UValueProps = this.UValProps;
            v2DUValueSectionElement.StartPoint = startPoint.Clone() as Vector3;
            v2DUValueSectionElement.EndPoint = endPoint.Clone() as Vector3;

            viewMan.InsertV2DObject(this, v2DUValueSectionElement);
        }

        /// <summary>
        /// Adds a 2D Representation to the viewman
        /// The viewMan is then responsible for the V2D object
        /// </summary>
        /// <param name="viewMan"></param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // Any exception while drawing is logged with this element as sender, and nothing more
            // is inserted.
            try
            {

                //if the viewman prefers viewspecifics and the object has no viewspecific => return
                //or if the viewman does not prefer view specifics and the object is viewspecific => return
                if ((viewMan.PrefersViewSpecific && !this.IsViewSpecific) || (!viewMan.PrefersViewSpecific && this.IsViewSpecific))
                    return;

                // If the outline cannot be built, neither the arrow nor the label is drawn.
                if (poly == null) ConstructSolidGeometry();
                if (poly == null) return;

                UValueSectionProperties ValSecProps = this.UValProps;

                // With a temporary colour, copies of the line and fill properties are passed in
                // place of the property objects themselves.
                if (tempColor != Color.Empty)
                {
                    LineProperties lp = new LineProperties(ValSecProps.LineProps);
                    FillProperties fp = new FillProperties(ValSecProps.FillProps);
                    Draw2DRepFake(viewMan, lp, fp);
                }
                else
                {
                    Draw2DRepFake(viewMan, ValSecProps.LineProps, ValSecProps.FillProps);
                }

                //---------

                //Beschriftung einfügen
                Vector2 v1 = (poly.Points[0] + poly.Points[6]) * 0.5;
                // v1 (the line above) is the midpoint of outline points 0 and 6, the two tail
                // corners. Point 3 is the tip, following the seven-point order that
                // GetArrowPolyLocationZero produces.
                Vector2 v2 = poly.Points[3];

                // v12 keeps the tail-to-tip direction taken before OrientLeftToRight may reorder
                // v1 and v2.
                Vector2 v12 = v2 - v1;
                // The label anchor starts halfway between the tail midpoint and the tip, in the
                // arrow's own orientation.
                Vector3 TextPos = new Vector3((v1 + v2) * 0.5);

                // The label angle below is taken from v1 and v2 after this call, while v12 and
                // TextPos were fixed before it.
                A.LetteringHelper.OrientLeftToRight(ref v1, ref v2);

                Vector2 v = v2 - v1;

                if (txtProps == null)
                {
                    txtProps = new TextProperties(typeof(UValueSectionElement));
                }

                // Lettering is shown when it is set; when it is null or empty, Lettering2 is shown
                // instead.
                txtProps.Text = string.IsNullOrEmpty(ValSecProps.Lettering) ? ValSecProps.Lettering2 : ValSecProps.Lettering;
                // The angle is in radians from atan2 of the oriented direction; for example, a
                // direction of (0,1) gives π/2.
                txtProps.Angle = Math.Atan2(v.y, v.x);
                txtProps.TextData.HAlign = HAlignment.Right;
                txtProps.TextData.VAlign = VAlignment.Center;

                // The text height follows the arrow's full shaft width and shrinks as the view
                // scale grows. For example, W1 = 0.05 at a scale of 1 gives a height of 0.1 × 0.9
                // = 0.09 and a width of 0.27.
                double dTextHeight = (UValProps.W1 * 2) * 0.9 / viewMan.Scale;
                double dTextWidth = dTextHeight * 3;

                // Both vectors are normalized here; only their directions are used below.
                double l = v12.Normalize();
                double l2 = v.Normalize();

                // The anchor shifts across the oriented direction by 0.1 × W1 and back toward the
                // tail along v12 by 0.5 × W1. With W1 = 0.05 and unit directions, these shifts are
                // 0.005 and 0.025.
                Vector2 vr = new Vector2(-v.y, v.x) * -0.1 * UValProps.W1;
                Vector2 vu = v12 * -0.5 * UValProps.W1;

                TextPos.x += vr.x;
                TextPos.y += vr.y;
                TextPos.x += vu.x;
                TextPos.y += vu.y;

                // The normal path uses the shared txtProps. The temporary-colour path uses a copy,
                // so the cached txtProps keeps its own colour.
                if (tempColor == Color.Empty)
                {
                    viewMan.InsertText(this, TextPos, txtProps, dTextHeight, dTextWidth,
                                       V2DObjectBehaviorFlags.IsEnabled
                                       | V2DObjectBehaviorFlags.IsRender
                                       | V2DObjectBehaviorFlags.ShowBorder);
                }
                else
                {
                    TextProperties txtPropsTemp = new TextProperties(txtProps);
                    txtPropsTemp.TextData.Color = tempColor;

                    viewMan.InsertText(this, TextPos, txtPropsTemp, dTextHeight, dTextWidth,
                                       V2DObjectBehaviorFlags.IsEnabled
                                       | V2DObjectBehaviorFlags.IsRender
                                       | V2DObjectBehaviorFlags.ShowBorder);
                }
            }
            catch (Exception Exc)
            {
                // Failures are logged with this element as sender.
                Logging.Log(this, Exc.StackTrace, LoggingType.FATAL);
            }
        }

        /// <summary>
        /// Construct all 3D polys for
        /// poly cache needs it
        /// </summary>
        public override void ConstructSolidGeometry()
        {
            //tool löschen
            parentTool = null;

            // The base geometry is built first, and then the outline is recomputed.
            base.ConstructSolidGeometry();

            try
            {
                // The arrow is built at the origin along the local axis with length d, then moved
                // onto the line by a matrix derived from the two points. For example, points 1.0
                // apart give d = 1.0, which selects the long-shaft outline in
                // GetArrowPolyLocationZero.
                Matrix4 m = new Matrix4(Matrix34.FromTwoPoints(startPoint, endPoint));
                double d = startPoint.GetDistanceTo(endPoint);

                UValueSectionProperties ValSecProps = this.UValProps;

                poly = ValSecProps.GetArrowPolyLocationZero(d);

                poly.Transform(m);
            }
            catch (Exception Exc)
            {
                Logging.Log(this, Exc.StackTrace, LoggingType.FATAL);
                // A null poly marks the failure, and Insert2DRep and ResizeData check for it
                // before using it.
                poly = null;
            }
        }

        /// <summary>
        /// Insert 3D Reps
        /// the core needs it
        /// poly cache needs it
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            //not supported
        }

        /// <summary>
        /// Get a 2d poly
        /// !important: can be null if vm is not 2d
        /// </summary>
        /// <param name="viewMan"></param>
        /// <returns></returns>
        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // Returns the cache only when the first view of the manager is a ViewMap2D. It does
            // not build poly, so it returns null if no construction has run yet.
            if (viewMan == null) return null;
            //1. Nothing there
            if (viewMan.Count == 0) return null;

            //2. Check view type
            if (!(viewMan[0] is ViewMap2D)) return null;

            return poly;
        }

        /// <summary>
        /// Called when poly3dcache becomes invalid
        /// </summary>
        public override void OnReconstructSolidGeometry()
        {
            //1. recalc polys (cypolycache calls ConstructSolidGeometry())
            base.OnReconstructSolidGeometry();
        }

        protected override void OnDocumentBaseObjectModified(Document sender, BaseObjectEventArgs eventArgs)
        {
            base.OnDocumentBaseObjectModified(sender, eventArgs);
        }

        #region ICloneable Members

        /// <summary>
        /// Clones this
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            // A regular clone gets a fresh GUID so that it can coexist with the source as a
            // separate object.
            return new UValueSectionElement(this)
            {
                objectGuid = Guid.NewGuid()
            };
        }

        /// <summary>
        /// Clone for undo
        /// Undo must have the orig guid
        /// </summary>
        /// <returns></returns>
        public override object CloneUndo()
        {
            // The copy constructor is used without assigning a new GUID.
            return new UValueSectionElement(this);
        }

        #endregion
        
        /// <summary>
        /// Adds pages
        /// </summary>
        /// <param name="args"></param>
        /// <returns></returns>
        public override IList PreparePageDialog(CyDialogPageArgs args)
        {
            // Without a page dialog there is nothing to set up, and null is returned.
            if (args.PageDialog == null)
                return null;
            
            //set title
            args.PageDialog.Text = ResourceHelper.GetString("DPUValueSectionEdit.UValueSectionHandle.Caption");

            //add dialog pages
            IList list = this.AddDialogPages(args);

            //handle adding and deleting automatically
            args.PageDialog.DataEventHandling = PageEventHandlingType.GenericEventHandling | PageEventHandlingType.AllPossibleDataEventHandling;
            
            // Returns the page list from AddDialogPages after the title and the generic data-event
            // handling have been set on the dialog.
            return list;
        }

        /// <summary>
        /// Serializes this object
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            //copy version number
            base.ObjectVersion = 1;

            //call base
            base.GetObjectData(info, context);

            // These key names must stay in step with the deserialization constructor.
            info.AddValue("StartPoint", startPoint);
            info.AddValue("EndPoint", endPoint);
        }

        #region property methods

        /// <summary>
        /// Gets the is part of psitherm
        /// </summary>
        public bool IsPartOfPsiTherm
        {
            // IsPartOfPsiTherm is always true, and NewCalculationIsNecessary below is always
            // false.
            get { return true; }
        }

        /// <summary>
        /// need new calculation
        /// </summary>
        public bool NewCalculationIsNecessary
        {
            get { return false; }
        }

        /// <summary>
        /// Gets the U-Value properties
        /// </summary>
        public UValueSectionProperties UValProps
        {
            get
            {
                // Walks the object properties on each call and returns the first
                // UValueSectionProperties found, or null if there is none. Callers such as
                // Insert2DRep keep the result in a local variable instead of calling it
                // repeatedly.
                IBasePropertiesEnumerator iter = objectProps.GetEnumerator();
                {
                    while (iter.MoveNext())
                    {
                        BaseProperties bp = iter.Current;
                        if (bp is UValueSectionProperties)
                            return bp as UValueSectionProperties;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the start point
        /// </summary>
        public Vector3 StartPoint
        {
            get { return startPoint; }
            // The setter stores the given instance without cloning, so later in-place edits by
            // this element also change the caller's vector.
            set { startPoint = value; }
        }

        /// <summary>
        /// Gets the end point
        /// </summary>
        public Vector3 EndPoint
        {
            get { return endPoint; }
            set { endPoint = value; }
        }

        /// <summary>
        /// Calculates the boundaries and u-value from the foil objects
        /// </summary>
        /// <param name="desProps"></param>
        /// <returns></returns>
        public bool Calc(UValueSectionProperties desProps)
        {
            // Returns false when there is no Foil; otherwise it works on the Foil's object list.
            if (Foil == null) return false;
            return Calc(Foil.BaseObjectList, desProps);
        }

        /// <summary>
        /// Calculates the boundaries and u-value from foilObjects
        /// </summary>
        /// <param name="foilObjects"></param>
        /// <param name="desProps"></param>
        /// <returns></returns>
        public bool Calc(Torvolio.CyCore.Collections.BaseObjectCollList foilObjects, UValueSectionProperties desProps)
        {
            // Returns the result of CalcUValue when the U-value is not free, and false when it is
            // free or an exception was logged. Rsi, Rse and the Fx fields are updated in both the
            // free and the non-free case.
            try
            {
                // Both lists start empty and are filled from foilObjects by
                // PsiDetailElement.InitSortObjectsInScratchList. The loops below read only these
                // two lists.
                BaseObjectCollList superObjects = new BaseObjectCollList();
                BaseObjectCollList boundaryObjects = new BaseObjectCollList();

                //#############################################################

                PsiDetailElement.InitSortObjectsInScratchList(foilObjects, superObjects, boundaryObjects);

                //#############################################################

                //Schnitte zählen

                SuperElementBaseProperties oSuperProps;

                RayXYZ raySearch = new RayXYZ(true, startPoint, endPoint);
                // The search ray is extended by 0.01 at each end. For example, a start of (0,0,0)
                // and an end of (1,0,0) give a ray from (-0.01,0,0) to (1.01,0,0), so layers and
                // boundaries that touch the endpoints are still crossed.
                Vector3 delta = raySearch.Dir.Normalized() * 0.01;

                raySearch = new RayXYZ(true, startPoint - delta, endPoint + delta);

                RayXYZArray rayArray = new RayXYZArray();
                // The clipping call takes a ray array, so the single search ray is wrapped in one.
                rayArray.Add(raySearch);

                // With a free U-value the layer list is not rebuilt and keeps its previous
                // content.
                if (!desProps.IsFreeUValue)
                {
                    // Collect all SuperelementPolys from Foil
                    RayXYZArray SuperRayArrayAll = new RayXYZArray();
                    // Each foil superobject is checked against the three superelement types. An
                    // object matching none of them leaves oSuperProps null and adds no pieces.
                    foreach (BaseObject oFilObj in superObjects)
                    {
                        Poly3ExList PolyObjects = new Poly3ExList();
                        oSuperProps = null;

                        // Check, if object is a SuperElementPoly and get the polys
                        if (oFilObj is SuperElementPoly)
                        {
                            SuperElementPoly oSuperE = oFilObj as SuperElementPoly;
                            foreach (Poly2Ex bPoly in oSuperE.BoundPolys)
                                PolyObjects.Add(new Poly3Ex(bPoly));

                            oSuperProps = oSuperE.SuperProps;
                        }
                        // Check, if object is a SuperElementRect and get the polys
                        if (oFilObj is SuperElementRect)
                        {
                            SuperElementRect oSuperE = oFilObj as SuperElementRect;

                            foreach (Poly2Ex bPoly in oSuperE.BoundPolys)
                                PolyObjects.Add(new Poly3Ex(bPoly));

                            oSuperProps = oSuperE.SuperProps;
                        }
                        // Check, if object is a SuperCrossSecElement and get the polys
                        if (oFilObj is SuperCrossSecElement)
                        {
                            SuperCrossSecElement oSuperE = oFilObj as SuperCrossSecElement;
                            foreach (Poly2Ex bPoly in oSuperE.BoundPolys)
                                PolyObjects.Add(new Poly3Ex(bPoly));

                            oSuperProps = oSuperE.SuperProps;
                        }

                        // Are some superelement polys found, calculated intersections with u-line
                        if (oSuperProps != null)
                        {
                            foreach (Poly3Ex PolyObject in PolyObjects)
                            {
                                // Contour 0 is clipped as the outer polygon, and every further
                                // contour goes into the hole list.
                                Poly3 ObjectPoly = PolyObject.Contours[0];

                                // Take holes into account
                                Poly3List ListBoundaryPolys = new Poly3List();
                                for (int nContCount = 1; nContCount < PolyObject.Contours.Count; nContCount++)
                                    ListBoundaryPolys.Add(PolyObject.Contours[nContCount]);

                                // Returns the pieces of the search ray that lie inside the
                                // polygon. Each piece is tagged with its superelement properties
                                // so that a material can be looked up after sorting.
                                RayXYZArray pointsSuperinside = AxisClipping.ClippAxisList(rayArray, ObjectPoly, ListBoundaryPolys, true);

                                if (pointsSuperinside == null)
                                    continue;
                                if (pointsSuperinside.Count <= 0)
                                    continue;

                                foreach (RayXYZ Ray in pointsSuperinside.Rays)
                                {
                                    Ray.Tag = oSuperProps;
                                    SuperRayArrayAll.Add(Ray);
                                }
                            }
                        }
                    }

                    // Build layer list
                    double[] LambaSearch = new double[SuperRayArrayAll.Count];
                    // Each piece is ranked by the ray parameter of its origin projected onto
                    // raySearch, which orders the pieces from the start toward the end.
                    for (int i = 0; i < LambaSearch.Length; i++)
                        LambaSearch[i] = RayXYZ.GetLambdaPlumb(raySearch, SuperRayArrayAll.Item(i).Org);

                    // InSertionSortierung
                    int ArraySortSize = SuperRayArrayAll.Count;
                    // A Shell sort with gaps n/2, n/4 … 1; for example, 5 pieces use gaps 2 and
                    // then 1. Rays and lambdas are swapped together so that each key stays paired
                    // with its ray.
                    for (int h = ArraySortSize / 2; h > 0; h /= 2)
                    {
                        for (int i = h; i < ArraySortSize; i++)
                        {
                            for (int j = i - h; j >= 0 && LambaSearch[j] > LambaSearch[j + h]; j -= h)
                            {
                                int nIdx = j + h;

                                RayXYZ Temp = SuperRayArrayAll.Rays[j] as RayXYZ;
                                SuperRayArrayAll.Rays[j] = SuperRayArrayAll.Rays[nIdx];
                                SuperRayArrayAll.Rays[nIdx] = Temp;

                                Double lp = LambaSearch[j];
                                LambaSearch[j] = LambaSearch[nIdx];
                                LambaSearch[nIdx] = lp;
                            }
                        }
                    }

                    // Fill into layer list
                    desProps.LayerList.Clear();
                    // Adds one layer per piece in sorted order. Each layer takes the first
                    // material of the piece's superelement and the length of the piece as its
                    // thickness.
                    foreach (RayXYZ oSearchRay in SuperRayArrayAll.Rays)
                    {
                        SuperElementBaseProperties oSuperProp = oSearchRay.Tag as SuperElementBaseProperties;
                        try
                        {
                            // If building a layer throws, for example when a piece has no usable
                            // material, that piece is logged and skipped, and the rest are still
                            // added.
                            desProps.LayerList.Add(new UValueSectionLayer((oSuperProp.Materials[0] as AECMaterial),
                                                                           oSearchRay.Dir.Length));
                        }
                        catch (Exception Exc)
                        {
                            Logging.Log(this, Exc.StackTrace, LoggingType.FATAL);
                        }
                    }
                } //End Free = false

                //#############################################################

                BoundaryElement inside = null;
                // inside and outside end up as the last boundary of each kind whose polygon edges
                // cross raySearch.
                BoundaryElement outside = null;

                //temporäre als unterscheidungskriteirum
                Vector3List pointsInSide = new Vector3List();

                foreach (BoundaryElement oBE in boundaryObjects)
                {
                    // Tests each edge of the polygon, from point i-1 to point i, against the
                    // search ray using the given tolerances.
                    for (int i = 1; i < oBE.Polygon.Points.Count; i++)
                    {
                        RayXYZ seg = new RayXYZ(true, oBE.Polygon.Points[i - 1], oBE.Polygon.Points[i]);

                        Vector3 p = RayXYZ.InterSectionTwoLines(raySearch, seg, 0.000001, 0.0001);

                        if (p != null)
                        {
                            // Tagging the hit with its boundary lets the fallback below recover
                            // the boundary from the nearest or farthest point.
                            p.Tag = oBE;

                            int idx = pointsInSide.Add(p);

                            // inside and insideFree count as inside; outside, free, earth and
                            // outsideFree count as outside. Other types are recorded as hits but
                            // select neither.
                            switch (oBE.BoundProps.BoundType)
                            {
                                case BoundaryType.inside:
                                case BoundaryType.insideFree:
                                    inside = oBE;
                                    break;
                                case BoundaryType.outside:
                                case BoundaryType.free:
                                case BoundaryType.earth:
                                case BoundaryType.outsideFree:
                                    outside = oBE;
                                    break;
                            }
                        }
                    }
                }

                // If either side is missing but some edge was hit, both are reset: the hit nearest
                // the start becomes inside and the farthest becomes outside. A single hit gives
                // vMin and vMax the same point, so outside stays null.
                if(inside == null || outside == null)
                {
                    //If there are intersections with boundaries, find the inner and outer-boundaries anyway
                    if (pointsInSide.Count > 0)
                    {
                        inside = null;
                        outside = null;

                        double dMin = double.MaxValue;
                        double dMax = double.MinValue;
                        Vector3 vMin = null;
                        Vector3 vMax = null;

                        foreach (var point in pointsInSide)
                        {
                            // Get distance to origin
                            double distToOrigin = RayXYZ.GetLambdaPlumb(raySearch, point);
                            // and check whether distance is smaller or larger
                            if (distToOrigin < dMin)
                            {
                                vMin = point;
                                dMin = distToOrigin;
                            }
                            if (distToOrigin > dMax)
                            {
                                vMax = point;
                                dMax = distToOrigin;
                            }
                        }
                        inside = vMin.Tag as BoundaryElement;
                        if (vMin != vMax)
                            outside = vMax.Tag as BoundaryElement;
                    }
                }

                // Rsi and Rse are overwritten only for the side that was found, each from the
                // psiRs value of that boundary.
                if (inside != null) desProps.Rsi = inside.BoundProps.Data.psiRs;
                if (outside != null) desProps.Rse = outside.BoundProps.Data.psiRs;

                //Adopt environment temperature
                if (outside != null)
                {
                    // The entries with Id -1 and Id 0 must both exist in Fxlist; otherwise the Fx
                    // fields are left unchanged.
                    BoundaryFxEntry OldFreeFx = PsiTherm.L.Fxlist.Find(x => x.Id == -1);
                    BoundaryFxEntry InheritFx = PsiTherm.L.Fxlist.Find(x => x.Id == 0);
                    if (OldFreeFx != null && InheritFx != null)
                    {
                        // With TakeFx set, the factor comes from the boundary temperature when
                        // CalcFactorFxFrom succeeds, and from the boundary's FactorFx otherwise.
                        // The index is set to the combo index of the Id -1 entry.
                        if (outside.BoundProps.TakeFx)
                        {
                            double FxFactor;
                            if(BoundaryElement.CalcFactorFxFrom(outside.BoundProps.Data.psiTemp, out FxFactor))
                            {
                                desProps.FxValue = FxFactor;
                            }
                            else
                            {
                                desProps.FxValue = outside.BoundProps.FactorFx;
                            }
                            desProps.FxTypeIndex = OldFreeFx.ComboIndex;
                        }
                        else
                        {
                            //try search bounditem by value
                            int comboIndex = -1;
                            // Looks for the first preset whose Fx equals the current FxValue
                            // within 0.00001. Entries with combo index 0 and the Id -1 entry are
                            // skipped.
                            foreach (var item in PsiTherm.L.Fxlist)
                            {
                                if (item.ComboIndex == 0 || item.Id == -1) continue;
                                if(Math.Abs(desProps.FxValue - item.Fx) < 0.00001)
                                {
                                    comboIndex = item.ComboIndex;
                                    break;
                                }
                            }

                            //get saved
                            double dbSavedFx = desProps.FxValue;
                            // If the saved index is out of range, dbSavedFx is set to NaN so it
                            // never matches, and a matching preset uses its own combo index.
                            try { dbSavedFx = PsiTherm.L.Fxlist[desProps.SavFxTypeIndex].Fx; }
                            catch { dbSavedFx = double.NaN; }

                            // When a preset matches and the entry at position SavFxTypeIndex has
                            // the same Fx, the saved index is kept. For example, FxValue 0.6
                            // matching a preset with combo index 2, while entry 5 also has Fx 0.6
                            // and SavFxTypeIndex is 5, gives FxTypeIndex 5; otherwise it would be
                            // 2.
                            if(comboIndex >= 0)
                            {
                                if (Math.Abs(dbSavedFx - desProps.FxValue) < 0.00001)
                                    desProps.FxTypeIndex = desProps.SavFxTypeIndex;
                                else
                                    desProps.FxTypeIndex = comboIndex;
                            }
                            else
                            {
                                // No preset matches the current value, so index 0 is used.
                                desProps.FxTypeIndex = 0;
                            }
                        }
                    }
                }
                else
                {
                    // Without an outside boundary, the index falls back to 0.
                    desProps.FxTypeIndex = 0;
                }

                //Calc Uvalue
                if (!desProps.IsFreeUValue)
                    return desProps.CalcUValue();
                else
                    return false;
            }
            catch (Exception Exc)
            {
                // Any failure in the calculation is logged and reported as false; desProps may
                // already be partly updated.
                Logging.Log(this, Exc.StackTrace, LoggingType.FATAL);
                return false;
            }
        }
        #endregion

        public void NotifyParentFormHidingRequested(UValueSectionEventArgs uValueArgs)
        {
            if (OnParentFormHiding != null)
            {
                // The event is raised only when there are subscribers, with this element as
                // sender.
                OnParentFormHiding(this, uValueArgs);
            }
        }
    }
}
