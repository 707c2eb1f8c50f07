/*
 * Handles interactive dormer placement on roofs and holds the dialog data for the inferior purlin
 * on the jamb sill. DormerToolBase loads the dormer style properties, plus three cheek and three
 * layout property sets, and keeps a static buffer of roof surfaces taken from the roofs on its
 * foil. DormerToolOnePoint picks a roof section under the mouse and turns the dormer-generated
 * faces of a preview dormer into cursor geometry. On a click it builds the real dormer, shows it
 * in a dialog and, if confirmed, inserts it. JampSillInfPurlinProperties keeps purlin values in a
 * TemplatePurlin and solves the eaves-height relation for one unknown at a time.
 */
namespace Torvolio.CaltaRa.Elements.Roof
{
    using Torvolio.CaltaRa.Elements.Layer;
    using Torvolio.CaltaRa.Elements.Wall;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Collections;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyRoof;
    using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Configuration;
    using Torvolio.CyVisu;
    using Infragistics.Win.UltraWinTree;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.Serialization;
    using System.Security.Permissions;
    using System.Windows.Forms;
    /// <summary>
    /// Base class for interactive placement of dormer.
    /// </summary>
    public abstract class DormerToolBase : Torvolio.CyCore.Tools.Tool
    {
        #region member data

        /// <summary>Buffer AEC roof surface, shared by all tools</summary>
        protected static List<AECRoofSurface> mSurfaces = new List<AECRoofSurface>();

        /// <summary>Current dormer style properties.</summary>
        protected DormerBaseProperties dormerProps;

        /// <summary>List of properties for dormer's cheeks (wall carpet).</summary>
        private readonly BasePropertiesCollList props1 = new BasePropertiesCollList(3);

        /// <summary>List of properties for dormer's cheeks' layout.</summary>
        private readonly BasePropertiesCollList props2 = new BasePropertiesCollList(3);

        /// <summary>Dormer type</summary>
        protected eDormerTypes mType = eDormerTypes.Gable;

        /// <summary>Current dormer's RoofSection.</summary>
        protected RoofSection mCurrentSection;


        /// <summary>
        /// Face polygons of the dormer preview, already shifted by the story level; set to null
        /// whenever nothing is picked, so the cursor has nothing to draw.
        /// </summary>
        internal Poly3List cursorFaces;
        #endregion

        #region ctors

        /// <summary>
        /// Ctor.
        /// </summary>
        public DormerToolBase(Torvolio.CyCore.Document doc, Torvolio.CyCore.BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Torvolio.CyCore.Tools.Tool.ExclusiveMode exclusiveMode, eDormerTypes dormerType)
           : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            // The type must be set first, because GetActiveDormerProperties looks up the style by
            // (int)mType.
            this.mType = dormerType;
            this.GetActiveDormerProperties();

            // Each call appends one entry to props1 in Front, Left, Right order, so those sets sit
            // at indices 0, 1 and 2; the list is later copied into dormer property lists in that
            // order.
            GetDormerCheekProperties(WallLocation.Front);
            GetDormerCheekProperties(WallLocation.Left);
            GetDormerCheekProperties(WallLocation.Right);

            // Same order for the layout sets in props2.
            GetDormerLayoutProperties(WallLocation.Front);
            GetDormerLayoutProperties(WallLocation.Left);
            GetDormerLayoutProperties(WallLocation.Right);

            // Rebuilds the static surface buffer from the current foil. Every new tool replaces
            // the list that all tools share.
            CreateSufaceBuffer();

            // The cursor is created last, once the properties and the surface buffer exist.
            this.cursor = new CursorDormer(this);
        }
        #endregion

        #region private methods

        /// <summary>Initialisieren den DormerProps</summary>
        private void GetActiveDormerProperties()
        {
            //----------------------
            dormerProps = (DormerBaseProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties
            (this.DormerObjectType, (int)this.mType, DormerPropertiesType);
            // With no registered style for this object and properties type, the tool cannot be
            // built, so construction fails here.
            if (dormerProps == null)
            {
                throw new BaseInvalidOperationException("No dormer properties registered!");
            }
            // A style with no materials gets the default materials before its visualisation
            // materials are created.
            if (dormerProps.Materials.Count == 0)
            {
                dormerProps.CreateDefaultMaterials();
            }
            // Indices are reset before the visualisation materials are instantiated again for this
            // tool.
            dormerProps.Materials.ResetVisuMaterialIndices();
            dormerProps.Materials.InstantiateVisuMaterials(true);
        }

        /// <summary>Initialisieren den Wand Panel Props</summary>
        private void GetDormerCheekProperties(WallLocation lociastionType)
        {
            // The lookup key is the dormer object type plus the wall subtype that BaseDormer
            // derives from the location.
            BaseWallProperties prop = (BaseWallProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties
            (
            this.DormerObjectType, BaseDormer.WallSubType(lociastionType), typeof(BaseWallProperties));
            // If nothing is registered, a new set is built for this location and filled from the
            // stored dialog defaults.
            if (prop == null)
            {
                prop = new BaseWallProperties(this.DormerObjectType, (int)lociastionType, true);
                prop.ReadDefaults(new CyDialogDefaultsEventArgs(prop, false));
            }
            if (prop.Materials.Count == 0)
            {
                prop.CreateDefaultMaterials();
            }
            prop.Materials.InstantiateVisuMaterials(true);
            this.props1.Add(prop);
        }

        /// <summary>Initialisieren den Layout Panel Props</summary>
        private void GetDormerLayoutProperties(WallLocation lociastionType)
        {
            // Same lookup-or-create pattern as the cheek properties, but with the layout
            // properties type; no default materials are created here.
            BaseLayoutProperties prop = (BaseLayoutProperties)Torvolio.CyCore.Application.BaseProps.FindBaseProperties
            (
            this.DormerObjectType, BaseDormer.WallSubType(lociastionType), typeof(BaseLayoutProperties));
            if (prop == null)
            {
                prop = new BaseLayoutProperties(DormerObjectType, (int)lociastionType, true);
                prop.ReadDefaults(new CyDialogDefaultsEventArgs(prop, false));
            }
            prop.Materials.InstantiateVisuMaterials(true);
            this.props2.Add(prop);
        }

        /// <summary>
        /// Replaces the shared buffer with a new list, then collects the AECRoofSurface children of
        /// every BaseRoof on the tool's foil. The BaseDormer type is passed as FindChildren's third
        /// argument.
        /// </summary>
        protected virtual void CreateSufaceBuffer()
        {
            try
            {
                // Assigning a new list instead of clearing it leaves any list another caller still
                // holds untouched.
                mSurfaces = new List<AECRoofSurface>();
                foreach (IBaseObject bo in foil.BaseObjectList)
                {
                    BaseRoof roof = bo as BaseRoof;
                    if (roof != null)
                    {
                        BaseObjectCollList childs = roof.FindChildren(typeof(AECRoofSurface), true, typeof(BaseDormer));
                        foreach (IBaseObject bch in childs)
                        {
                            AECRoofSurface rs = (AECRoofSurface)bch;
                            mSurfaces.Add(rs);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception is only logged, so the buffer may keep the surfaces collected
                // before the failure.
                Logging.Log(this, "CreateSufaceBuffer", ex);
            }
        }

        /// <summary>
        /// Findet Wand entlang der Surface (parallel zur Referenzkante).
        /// </summary>
        internal BaseWall FindWall(Vector3 pt, ViewMapGeo vm)
        {
            // Looks among the walls under the cursor for one nearly parallel to the current
            // section's reference edge. Uses mCurrentSection, so a section must have been picked
            // first.
            try
            {
                Line3 secline = this.mCurrentSection.ReferenceEdge;
                // Unit direction of the reference edge, p1 to p2.
                Vector3 secDirNorm = Vector3.Normalize(secline.p2 - secline.p1);

                BaseWall wall = null;
                ObjectDetectionArgs oda = new ObjectDetectionArgs();
                oda.IncludeTypes.Add(typeof(BaseWall));
                // The world point is converted to device coordinates, because hit-testing works on
                // screen positions.
                BaseObjectCollList objs = vm.ObjectsUnderCursor(vm.WCtoDC(pt), oda);
                if (objs != null)
                {
                    foreach (IBaseObject iob in objs)
                    {
                        BaseWall bq = iob as BaseWall;
                        // Walls on other foils are ignored.
                        if (bq != null && this.foil.Equals(bq.Foil))
                        {
                            Vector3 blockQuadDirNorm = bq.Direction;
                            Vector3 cross = Vector3.CrossProduct(secDirNorm, blockQuadDirNorm);
                            // The cross product's length is near zero only for parallel or
                            // antiparallel directions. For example, (1,0,0) against (-1,0,0) gives
                            // 0 and is accepted, while (1,0,0) against (0,1,0) gives 1 and is
                            // rejected. The first match wins.
                            if (cross.Length < 0.0017)
                            {
                                wall = bq;
                                break;
                            }
                        }
                    }
                }
                return wall;
            }
            catch (Exception ex)
            {
                // Any exception, including one from a null mCurrentSection, is logged and returns
                // null.
                Logging.Log(this, "FindWall", ex);
                return null;
            }
        }

        /// <summary>
        /// Pick-up the roof surface.
        /// </summary>
        protected virtual AECRoofSurface PickRoofSurface(Ray viewRay, ref Vector3 outInterPt)
        {
            if (mSurfaces == null)
            {
                this.CreateSufaceBuffer();
                if (mSurfaces != null)
                {
                    return null;
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Create new dormer - born!
        /// </summary>
        protected virtual BaseDormer NewDormer(Vector2 refPoint, RoofSection pickedSection, BasePropertiesCollList propsList, bool cursorring)
        {
            // cursorring is passed through to BaseDormer: true for the preview dormer, false for
            // the one that is inserted.
            BaseDormer dorm = new BaseDormer(document, pickedSection, cursorring, propsList);
            return dorm;
        }

        /// <summary>
        /// Creates cursor - retruns face polygons
        /// </summary>
        protected virtual Poly3List CreateTheCursor(RoofSection pickedSection, Vector3 interPt)
        {
            // Collects only the dormer-generated roof faces; it stays empty when the roof
            // computation fails.
            Poly3List res = new Poly3List();

            Line3 sectionLine = pickedSection.ReferenceEdge;
            Vector3 secDirVect = sectionLine.p2 - sectionLine.p1;

            // Moves the reference edge's p1 to the origin and rotates about Z by the edge's angle
            // in the XY plane. An edge running along +Y, such as (0,0,0) to (0,5,0), gives
            // Atan2(5,0) = π/2.
            Matrix34 mat = Matrix34.Translation(-sectionLine.p1.x, -sectionLine.p1.y, -sectionLine.p1.z) *
                                   Matrix34.RotationZ(Util.Atan2(secDirVect.y, secDirVect.x));
            // The picked point is mapped into this local 2D frame with z forced to 0, so only its
            // plan position counts.
            Vector2 refPointVect = mat.MultPointUV(interPt.x, interPt.y, 0.0);

            //insert jump back wall's properties to list
            DormerProps.ParentSection = pickedSection;
            // These assignments change the shared DormerProps object itself, so the last preview
            // position stays on it until TransferPoint sets it again.
            DormerProps.LocalPosition = refPointVect;

            // Order is dormer style first, then the three cheek sets, then the three layout sets:
            // seven entries.
            BasePropertiesCollList collProp = new BasePropertiesCollList();
            collProp.Add(DormerProps);
            collProp.AddRange(props1);
            collProp.AddRange(props2);

            // With more than one crease in the section, eyebrow, trapezoidal and hip dormers get
            // no preview, and null is returned instead of an empty list.
            if (pickedSection.RoofCreases.Count > 1)
            {
                if (DormerProps.Typ == eDormerTypes.Eyebrow || DormerProps.Typ == eDormerTypes.Trapezoidal ||
                    DormerProps.Typ == eDormerTypes.Hip)
                {
                    return null;
                }
            }
            BaseDormer cursorDormer = this.NewDormer(refPointVect, pickedSection, collProp, true);

            // The temporary parent roof is copied into a standalone CyRoofStyle, so computing the
            // preview does not change the roof in the model.
            CyRoofStyle roof = new CyRoofStyle();
            BaseRoof bRoof = cursorDormer.ParentRoofTemporary;
            if (bRoof != null)
            {
                bRoof.CopyValuesTo(roof);
            }
            // Story level offset added to every z; it stays 0 when the foil has no story.
            Double fc = 0.0;
            BStory story = AECManager.GetStoryFromFoil(this.Document, foil);
            if (story != null)
            {
                fc = story.Level;
            }

            if (roof.ComputeRoof())
            {
                foreach (Poly3 p3x in roof.GetRoofPolygons())
                {
                    // Every computed polygon is cast to CyRoofSurface to read IsFromDormer.
                    CyRoofSurface rSurf = (CyRoofSurface)p3x;
                    if (rSurf.IsFromDormer)
                    {
                        Poly3 poly = new Poly3();
                        foreach (Vector3 v3 in rSurf.Points)
                        {
                            // New vectors are built with the level offset added, so the roof's own
                            // polygons keep their z values.
                            poly.Points.Add(new Vector3(v3.x, v3.y, v3.z + fc));
                        }
                        res.Add(poly);
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Converts a mouse position into a view ray and delegates to the ray overload. Views that
        /// are not a ViewMapGeo return null.
        /// </summary>
        protected AECRoofSurface PickRoofSurface(Torvolio.CyCore.IViewMapGeo viewMap, Point mousePt, ref Vector3 interPt)
        {
            ViewMapGeo vm = viewMap as ViewMapGeo;
            if (vm != null)
            {
                Ray viewRay = vm.GetViewRay(mousePt);
                return this.PickRoofSurface(viewRay, ref interPt);
            }
            return null;
        }

        /// <summary>
        /// Returns the roof section data of the surface picked along the view ray, or null when the
        /// view type does not match, nothing is hit, or an exception is logged.
        /// </summary>
        protected RoofSection PickRoofSection(Torvolio.CyCore.IViewMapGeo viewMap, Point mousePt, ref Vector3 interPt)
        {
            try
            {
                ViewMapGeo vm = viewMap as ViewMapGeo;
                if (vm != null)
                {
                    Ray viewRay = vm.GetViewRay(mousePt);
                    AECRoofSurface aecSurface = PickRoofSurface(viewRay, ref interPt);
                    if (aecSurface != null)
                    {
                        return aecSurface.ParentRoofSectionData;
                    }
                }
                return null;
            }
            catch (Exception ex)
            {
                Logging.Log(this, "PickRoofSection", ex);
                return null;
            }
        }

        /// <summary>
        /// Applies the tool's last snap result to point. Only Object snaps move it; TargetLine and
        /// Angle snaps are only traced.
        /// </summary>
        internal static void SetSnapKoords(Torvolio.CyCore.Tools.Tool tool, ref Vector3 point)
        {
            try
            {
                SnapInfo si = tool.LastSnapInfo;
                // With no snap info or an empty one, point keeps its value.
                if (si != null && si.Count > 0)
                {
                    foreach (SnapData d in si)
                    {
                        switch (d.Type)
                        {
                            case SnapData.SnapType.Object:
                                Trace.WriteLine(d.Type.ToString());
                                // The vector behind point is overwritten in place, so point must
                                // not be null; if several Object snaps exist, the last one wins.
                                point.CopyValuesFrom(d.SnapPointWC);
                                break;

                            case SnapData.SnapType.TargetLine:
                                Trace.WriteLine(d.Type.ToString());
                                break;

                            case SnapData.SnapType.Angle:
                                Trace.WriteLine(d.Type.ToString());
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The method is static and has no tool instance to pass, so null is logged as the
                // source.
                Logging.Log(null, "SetSnapKoords", ex);
            }
        }

        /// <summary>
        /// Drops the shared buffer. The next PickRoofSurface call sees null and rebuilds it through
        /// CreateSufaceBuffer.
        /// </summary>
        public static void ClearRoofSurfaceBuffer()
        {
            if (mSurfaces != null)
            {
                mSurfaces = null;
            }
        }

        #endregion

        #region properties

        /// <summary>
        /// Derived tools can override these two types to change which properties the lookups in the
        /// constructor find.
        /// </summary>
        protected virtual Type DormerObjectType
        { get { return typeof(BaseDormer); } }

        protected virtual Type DormerPropertiesType
        { get { return typeof(DormerBaseProperties); } }


        /// <summary>
        /// The style object shared by the preview and by the dormer that gets created; its
        /// ParentSection and LocalPosition are overwritten on each pick.
        /// </summary>
        public virtual DormerBaseProperties DormerProps
        { get { return this.dormerProps; } }

        /// <summary>
        /// The three cheek property sets, in Front, Left, Right order.
        /// </summary>
        public BasePropertiesCollList WallProps
        { get { return props1; } }

        /// <summary>
        /// The three layout property sets, in Front, Left, Right order.
        /// </summary>
        public BasePropertiesCollList LayoutProps
        { get { return props2; } }

        /// <summary>
        /// Gets or sets the cursor faces of the dormer preview.
        /// </summary>
        public Poly3List CursorFaces
        {
            get { return this.cursorFaces; }
            set { this.cursorFaces = value; }
        }
        #endregion
    }

    /// <summary>
    /// Implements tool to insert the dormer just by one click.
    /// </summary>
    public class DormerToolOnePoint : DormerToolBase
    {
        #region member data

        /// <summary>
        /// Intersection point filled by PickRoofSection on mouse down.
        /// </summary>
        private Vector3 autoPt;

        #endregion

        #region ctors

        /// <summary>
        /// Ctor.
        /// </summary>
        public DormerToolOnePoint(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode, eDormerTypes dtyp)
           : base(doc, foil, undoText, cursor, exclusiveMode, dtyp)
        {
        }

        #endregion

        #region private methods

        #endregion

        #region overriden methods

        /// <summary>
        /// Refreshes the preview for the position under the mouse. CursorFaces is cleared first, so
        /// a pick that misses leaves no stale preview.
        /// </summary>
        private void AutoFind(IViewMapGeo map, Point mousePt)
        {
            // Starts as null and is passed by ref, so the picking code is what supplies the point.
            Vector3 pt = null;
            this.CursorFaces = null;

            this.mCurrentSection = this.PickRoofSection(map, mousePt, ref pt);
            if (this.mCurrentSection != null)
            {
                // The null-conditional keeps the trace from throwing when no point was supplied.
                Trace.WriteLine("DormerToolOnePoint.OnMouseDown: " + pt?.ToString());
                this.CursorFaces = this.CreateTheCursor(mCurrentSection, pt);
            }
        }

        /// <summary>
        /// Rebuilds the preview only when the tool's current point has changed since the last move,
        /// which avoids recomputing the roof on every event.
        /// </summary>
        public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            base.OnMouseMove(sender, e, viewMap);
            if (this.currentPoint != this.lastCurrentPoint)
            {
                Point p;
                // In a 2D view the device point comes from the tool's currentPoint; in any other
                // view the raw mouse position is used.
                if (viewMap is ViewMap2D)
                {
                    p = viewMap.WCtoDC(this.currentPoint);
                }
                else
                {
                    p = new Point(e.X, e.Y);
                }

                this.AutoFind(viewMap, p);

                CursorDormer wpc = this.cursor as CursorDormer;
                if (wpc != null)
                {
                    // Background first, then the cursor geometry, then the overlay. This order
                    // lets the overlay draw the preview just rebuilt.
                    this.UpdateAllViews(ViewUpdateReason.eLayerBackground);
                    wpc.UpdateCursor();
                    this.UpdateAllViews(ViewUpdateReason.eOverlay);
                }
            }
            return Result.Continue;
        }

        /// <summary>
        /// The section is picked before the base handler runs, so mCurrentSection already holds the
        /// clicked section when the base tool continues.
        /// </summary>
        public override Tool.Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            Point p = new Point(e.X, e.Y);
            // Clears the preview so it does not stay visible over the click.
            this.CursorFaces = null;

            this.mCurrentSection = this.PickRoofSection(viewMap, p, ref this.autoPt);

            return base.OnMouseDown(sender, e, viewMap);
        }

        /// <summary>
        /// Creates a dormer at the given point on the picked section, lets the user edit it in a
        /// dialog, and inserts it on OK. Returns Continue when no section or no dormer is
        /// available, Finish once the dialog has been shown (whether confirmed or cancelled), and
        /// Error on an exception.
        /// </summary>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            try
            {
                if (this.mCurrentSection == null)
                {
                    return Result.Continue;
                }
                Line3 sectionLine = this.mCurrentSection.ReferenceEdge;
                Vector3 secDirVect = sectionLine.p2 - sectionLine.p1;

                // Same local frame as CreateTheCursor: p1 of the reference edge at the origin,
                // rotated by the edge's angle in the XY plane.
                Matrix34 mat = Matrix34.Translation(-sectionLine.p1.x, -sectionLine.p1.y, -sectionLine.p1.z) *
                                       Matrix34.RotationZ(Util.Atan2(secDirVect.y, secDirVect.x));
                Vector2 refPointVect = mat.MultPointUV(point.x, point.y, 0.0);

                //insert jump back wall's properties to list
                this.DormerProps.ParentSection = this.mCurrentSection;
                this.DormerProps.LocalPosition = refPointVect;
                BasePropertiesCollList collProp = new BasePropertiesCollList();
                collProp.Add(DormerProps);
                collProp.AddRange(WallProps);
                collProp.AddRange(LayoutProps);

                // cursorring false: this is the real dormer, not the preview.
                BaseDormer bd = NewDormer(refPointVect, mCurrentSection, collProp, false);
                if (bd != null)
                {
                    Form parent = base.CurrentViewMap.View as Form;
                    CyTreeDialog dialog = new CyTreeDialog(DialogCreateFlags.DefaultsButton | DialogCreateFlags.OkButton | DialogCreateFlags.CancelButton);
                    if (DialogResult.OK == dialog.ShowDialog(parent, bd))
                    {
                        // Views are disabled during insertion; the returned flag records whether
                        // they have to be enabled again afterwards.
                        bool vis = document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
                        bool enableClipping = AECManager.DisableClipping();
                        try
                        {
                            //Dormer in das Element der Dachfläche einfügen
                            AECElement aec = bd.GetSectionElement(mCurrentSection);
                            if (aec != null)
                            {
                                //Dormer aus dem PSRoomFloor removen
                                AECElement aecParent = bd.Parent as AECElement;
                                // If the dormer is currently a child of a different element, it is
                                // detached there first so it ends up with only one parent.
                                if (aecParent != null && aec != aecParent)
                                {
                                    aecParent.RemoveChildElement(bd, false);
                                }

                                //Insert in PSRoofFloor
                                bd.InsertIntoRoof(aec);
                                // Document insertion records the undo step under the tool's undo
                                // text.
                                base.Document.Insert(bd, foil, undoText);
                                // Rebuilds the shared surface buffer from the foil after the
                                // insertion.
                                CreateSufaceBuffer();
                            }
                            else
                            {
                                // Without a section element the dormer is disposed and nothing is
                                // inserted.
                                bd.Dispose();
                            }
                        }
                        finally
                        {
                            // Clipping is enabled again only if DisableClipping reported it had
                            // been on. It is updated in every case, even after an exception.
                            if (enableClipping)
                                AECManager.EnableClipping();
                            AECManager.UpdateClipping(document);

                            if (vis) document.EnableAllViewMans(true);
                        }
                    }
                    else
                    {
                        // A cancelled dialog disposes the dormer, so nothing reaches the document.
                        bd.Dispose();
                    }
                    return Result.Finish;
                }
                return Result.Continue;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return Result.Error;
            }
        }

        /// <summary>
        /// Each call returns a new list holding only the dormer style; the cheek and layout sets
        /// are not listed.
        /// </summary>
        public override Torvolio.CyCore.Collections.BasePropertiesCollList Properties
        {
            get
            {
                return new BasePropertiesCollList() { this.DormerProps };
            }
        }

        #endregion
    }

    /// <summary>
    /// Properties of the inferior purlin resting on the jamb sill.
    /// </summary>
    [Serializable]
    public class JampSillInfPurlinProperties : CyDialogData, ICyDialogDefaultsProvider
    {
        #region Fields

        /// <summary>
        /// Records which of the purlin values counts as the variable one; it is stored and
        /// persisted but not read by the calculations below.
        /// </summary>
        private JampSillVariable variableValue;
        /// <summary>
        /// Holds support height, ground distance, plumb distance and the parent crease; the
        /// properties below read and write through it.
        /// </summary>
        private TemplatePurlin prlin = new TemplatePurlin();

        #endregion Fields

        #region Constructory

        public JampSillInfPurlinProperties()
        {
        }

        /// <summary>
        /// Copy constructor; used by Clone.
        /// </summary>
        public JampSillInfPurlinProperties(JampSillInfPurlinProperties source)
        {
            CopyValuesFrom(source);
        }

        /// <summary>
        /// Deserialization reads the same two keys that GetObjectData writes.
        /// </summary>
        protected JampSillInfPurlinProperties(SerializationInfo info, StreamingContext context)
        {
            this.variableValue = (JampSillVariable)info.GetValue("VariableValue", typeof(JampSillVariable));
            this.prlin = (TemplatePurlin)info.GetValue("Purlin", typeof(TemplatePurlin));
        }

        #endregion Konstructory

        #region Private methods

        private static void CopyProps(JampSillInfPurlinProperties jsProps, JampSillInfPurlinProperties sourceProps)
        {
            jsProps.variableValue = sourceProps.variableValue;
            // The purlin is cloned, so the copy and the source never share one TemplatePurlin.
            jsProps.prlin = sourceProps.prlin.Clone() as TemplatePurlin;
        }

        #endregion private methods

        #region public methods

        #region ICyDialogData

        public override void CopyValuesFrom(CyDialogData source)
        {
            JampSillInfPurlinProperties jsSource = source as JampSillInfPurlinProperties;
            // A source of any other type is rejected with an exception.
            if (jsSource == null) throw new BaseArgumentNullException("sourceProps");
            CopyProps(this, jsSource);
        }

        public override void CopyValuesTo(CyDialogData destination)
        {
            JampSillInfPurlinProperties jsDest = destination as JampSillInfPurlinProperties;
            if (!(destination is JampSillInfPurlinProperties)) throw new BaseArgumentNullException("destinationProps");
            CopyProps(jsDest, this);
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("VariableValue", this.variableValue);
            info.AddValue("Purlin", this.prlin);
        }

        public override object Clone()
        {
            return new JampSillInfPurlinProperties(this);
        }

        #endregion

        #region ICyDialogDefaultsProvider

        /// <summary>
        /// Loads values from the "JampPurlinProps" category. A missing option sets the result to
        /// false, but reading goes on; an option with a null value falls back to 0.1, or to
        /// SupportHeight for the variable. If the category itself is missing, nothing is read and
        /// true is returned; only a missing configuration category on the event args returns false.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool result = true;
            CyConfigCategory restoreKey = eventArgs.ConfigCategory;
            if (restoreKey != null)
            {
                CyConfigCategory cc = restoreKey.FindCategory("JampPurlinProps");
                if (cc != null)
                {
                    CyConfigOption option = cc.Options["supportHeight_h"];
                    if (option == null) result = false;
                    else SupportHeight_h = option.Value == null ? 0.1 : (double)option.Value;

                    option = cc.Options["distance_a"];
                    if (option == null) result = false;
                    else Distance_a = option.Value == null ? 0.1 : (double)option.Value;

                    option = cc.Options["distKerf"];
                    if (option == null) result = false;
                    else DistKerf_r = option.Value == null ? 0.1 : (double)option.Value;

                    option = cc.Options["VariableValue"];
                    if (option == null) result = false;
                    else variableValue = option.Value == null ? JampSillVariable.SupportHeight : (JampSillVariable)option.Value;

                    // The category name must be set before the purlin reads its own defaults.
                    prlin.CatName = "InfPurlin";
                    prlin.ReadDefaults(eventArgs);
                }
            }
            else
                result = false;

            return result;
        }

        /// <summary>
        /// Writes the current values into "JampPurlinProps", creating the category and any missing
        /// option, then returns whether persisting the configuration succeeded.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            bool result = true;
            CyConfigCategory restoreKey = eventArgs.ConfigCategory;
            if (restoreKey != null)
            {
                CyConfigCategory cc = restoreKey.FindCategory("JampPurlinProps");
                if (cc == null)
                {
                    cc = new CyConfigCategory("JampPurlinProps");
                    restoreKey.Categories.Add(cc);
                }

                // Options are created if missing, and every option receives the current value.
                CyConfigOption option = cc.Options["supportHeight_h", true];
                if (option != null) option.Value = SupportHeight_h;

                option = cc.Options["distance_a", true];
                if (option != null) option.Value = Distance_a;

                option = cc.Options["distKerf", true];
                if (option != null) option.Value = DistKerf_r;

                option = cc.Options["VariableValue", true];
                // The enum is written as an int.
                if (option != null) option.Value = (int)variableValue;

                prlin.CatName = "InfPurlin";
                prlin.WriteDefaults(eventArgs);

                result = restoreKey.Configuration.PersistChanges();
            }
            else
                result = false;

            return result;
        }

        #endregion

        public void RefreshValues()
        {
        }

        /// <summary>
        /// Eaves height = h + Thickness + r / cos(p) − (Prjct + a)·tan(p) + Cladding − Floor. For p
        /// = 45°, h = 0.5, Thickness = 0.2, r = 0.1, Prjct = 0.5, a = 0.1, Cladding = 0.05, Floor =
        /// 0: 0.5 + 0.2 + 0.1414 − 0.6 + 0.05 = 0.2914.
        /// </summary>
        public double GetEavesHeight()
        {
            RefreshValues();
            // Near 90° the cosine approaches 0, so 0 is returned instead of dividing by it.
            if (Util.Cos(PitchDEG * Math.PI / 180.0) < 0.00001)
            {
                return 0.0;
            }
            Double w = DistKerf_r / Util.Cos(PitchDEG * Math.PI / 180.0);
            Double vb = ((Prjct + Distance_a) * Util.Tan(PitchDEG * Math.PI / 180.0));
            Double rs = (this.SupportHeight_h + Thickness + w - vb + Cladding) - Floor;

            return rs;
        }

        /// <summary>
        /// Solves the eaves-height relation for a, taking the eaves height reported by the parent
        /// section's JampSillProps as the target, and stores the result in Distance_a.
        /// </summary>
        public double GetDistance()
        {
            RefreshValues();
            Double userEave = ParentCrease.ParentSection.JampSillProps.GetEavesHeight();
            if (Util.Cos(PitchDEG * Math.PI / 180.0) < 0.00001)
            {
                return 0.0;
            }
            Double w = DistKerf_r / Util.Cos(PitchDEG * Math.PI / 180.0);
            Double vb = Prjct * Util.Tan(PitchDEG * Math.PI / 180.0);

            Double rs = (SupportHeight_h + Thickness + w - userEave - Floor - vb + Cladding) /
                            Util.Tan(PitchDEG * Math.PI / 180.0);
            Distance_a = rs;
            return rs;
        }

        /// <summary>
        /// Solves the same relation for r: r = (Floor + target eaves + (Prjct + a)·tan(p) − (h +
        /// Thickness + Cladding))·cos(p). Stores the result in DistKerf_r.
        /// </summary>
        public double GetWood()
        {
            RefreshValues();
            Double userEave = ParentCrease.ParentSection.JampSillProps.GetEavesHeight();
            if (Util.Cos(PitchDEG * Math.PI / 180.0) < 0.00001)
            {
                return 0.0;
            }
            Double vb = ((Prjct + Distance_a) * Util.Tan(PitchDEG * Math.PI / 180.0));
            Double rs = ((Floor + userEave + vb) - (SupportHeight_h + Thickness + Cladding)) *
                        Util.Cos(PitchDEG * Math.PI / 180.0);
            DistKerf_r = rs;
            return rs;
        }

        /// <summary>
        /// Solves the relation for h from the parent section's eaves height. Unlike the two methods
        /// above, it returns the value without storing it.
        /// </summary>
        public double GetSupportheight()
        {
            RefreshValues();
            Double userEave = ParentCrease.ParentSection.JampSillProps.GetEavesHeight();
            if (Util.Cos(PitchDEG * Math.PI / 180.0) < 0.00001)
            {
                return 0.0;
            }
            Double w = (DistKerf_r / Util.Cos(PitchDEG * Math.PI / 180.0));
            Double vb = ((Prjct + Distance_a) * Util.Tan(PitchDEG * Math.PI / 180.0));
            Double rs = userEave - Cladding + vb - w - Thickness + Floor;

            return rs;
        }

        #endregion public methods

        #region  public properties

        /// <summary>
        /// The next three properties are stored on the purlin template, so they are serialized and
        /// persisted together with it.
        /// </summary>
        public double SupportHeight_h
        {
            get { return prlin.SuppHeight; }
            set { prlin.SuppHeight = value; }
        }

        public double Distance_a
        {
            get { return prlin.GroundDist; }
            set { prlin.GroundDist = value; }
        }

        public double DistKerf_r
        {
            get { return prlin.PlumbDis; }
            set { prlin.PlumbDis = value; }
        }

        public JampSillVariable VariableValue
        {
            get { return variableValue; }
            set { variableValue = value; }
        }

        /// <summary>
        /// Reads and writes through the purlin template; the calculation properties below all go
        /// through this crease.
        /// </summary>
        public RoofCrease ParentCrease
        {
            get { return prlin.ParentCrease; }
            set
            {
                prlin.ParentCrease = value;
                RefreshValues();
            }
        }

        /// <summary>
        /// Pitch in radians, taken from the crease; without a crease it is π/4.
        /// </summary>
        public double Pitch
        {
            get
            {
                if (ParentCrease != null)
                {
                    return ParentCrease.Pitch;
                }
                return Math.PI / 4.0;
            }
        }

        /// <summary>
        /// The same pitch in degrees, with 45 when there is no crease; the calculations convert it
        /// back to radians.
        /// </summary>
        public double PitchDEG
        {
            get
            {
                if (ParentCrease != null)
                {
                    return ParentCrease.Pitch * 180.0 / Math.PI;
                }
                return 45.00000;
            }
        }

        /// <summary>
        /// Unlike the purlin values, these properties read and write the shared crease or section
        /// directly, so setting them changes the model objects.
        /// </summary>
        public double Prjct
        {
            get { return ParentCrease.Overhang; }
            set { ParentCrease.Overhang = value; }
        }

        public double Cladding
        {
            get { return ParentCrease.RoofCladdingThickness; }
            set { ParentCrease.RoofCladdingThickness = value; }
        }

        public double Floor
        {
            get { return ParentCrease.FloorHeightPreset; }
        }

        public double Thickness
        {
            get { return ParentCrease.ParentSection.InferiorPurlinHeight; }
            set { ParentCrease.ParentSection.InferiorPurlinHeight = value; }
        }

        public double Width
        {
            get { return ParentCrease.ParentSection.InferiorPurlinWidth; }
            set { ParentCrease.ParentSection.InferiorPurlinWidth = value; }
        }

        public TemplatePurlin Purlin
        {
            get { return prlin; }
            set { prlin = value; }
        }

        #endregion public properties
    }
}
