/*
 * Places points for a polygon tool on a 3D reference plane, snapping to edges of construction
 * elements, to guides in the foil and to roof surfaces. Before use, callers fill the roof surface
 * buffer with CreateRoofSufaceBuffer or CreateRoofSurfaceBufferForAllFoils. The edge and guide
 * buffer is filled by CreateElementEdgeBuffer, or lazily by ModifyCursorOnReplace while
 * tempGuideList is null. On each cursor move, ModifyCursorOnReplace calls SetTargetPoint:
 * CursorSnap intersects the snapped edge or guide with the buffered rays, then
 * UpdateTargetPointOnRefPlane projects the result onto referencePlane or picks a roof surface.
 * SetReferencePlane creates the plane and its two matrices; the first TransferPoint afterwards
 * moves the plane's origin to the transferred target. Most methods share targetPoint,
 * currentPoint, the plane fields and the isReplacingCursor guard.
 */
using FenviVan.MelvaTix.Elements;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using DortaRo.Common.Tools;
using DortaRo.Elements;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DortaRo.Common.Tools
{
    /// <summary>
    /// Basisklasse für ein universelles 3D-Tool auf Dachflächen.
    /// Bietet Methoden für die Erkennung unter dem Cursor und das Snappen an Bauteilkanten und Hilfslinien.
    /// </summary>
    public class TorvolioTool3dUniversal : ToolPolygon
    {
        /// <summary>
        /// Ereignishandler für Hinzufügen von Kanten aller Elemente in das temporäre Kantenkatalog des Tools.
        /// </summary>
        public event OnAddElementEdgesEventHandler OnAddElementEdges;

        /// <summary>
        /// Ereignishandler für Hinzufügen von Guides aller Elemente in das temporäre Kantenkatalog des Tools.
        /// </summary>
        public event OnAddGuidesEventHandler OnAddGuides;

        /// <summary>
        /// Written by GetBarMatrix on every call as the full 3D length of the axis it was given,
        /// before any flattening onto the plane; read through AxisLength.
        /// </summary>
        protected double axisLenght;  //Länge der zuletzt berechneten Achse
        //Der Start-ViewMan
        protected ViewMan3D startViewMan;
        /// <summary>
        /// Null until SetReferencePlane finds a plane. While it is null, target points are not
        /// projected, GetBarMatrix works in world coordinates and the private TransferPoint falls
        /// back to the coordinate planes.
        /// </summary>
        protected PlanePN referencePlane;
        /// <summary>
        /// Every assignment in this class derives it by inverting referencePlaneMatrixInvers, so
        /// the two stay matched when both are set through the plane methods.
        /// </summary>
        private Matrix34 referencePlaneMatrix;
        private Matrix34 referencePlaneMatrixInvers;
        /// <summary>
        /// SetReferencePlane resets this to false. CorrectReferencePlaneOrientation sets it to true
        /// once it has moved the plane origin to a transferred point, so only the first transfer
        /// after a new plane moves it.
        /// </summary>
        protected bool explizitOrigin = false;
        //Zielpunkt im Referenzplane
        protected Vector3 targetPoint;
        //Schnittpunkt der Ansichtsgerade mit der referencePlane
        protected Vector3 interPoint;
        //Elementtypen die im aktuellen tool behandelt weren
        private ArrayList typeList = null;
        //Referenzkante
        protected Line3 refEdge;
        //Darstellungen der Dachflächen
        List<RepRoofSurface> globalRoofSurfacesRep = null;
        //Dachflächen, in denen gesnappt wird
        List<CyRoofSurface> globalRoofSurfaces = null;
        //Roofsurface Info unter dem Cursor
        protected CyRoofSurface currentRoofSurface = null;
        //AECElement unter dem Cursor
        protected AECElement currAecElement = null;

        /// <summary>
        /// Both lists stay null until CreateElementEdgeBuffer runs. CursorSnap returns false while
        /// tempElementEdgeList is null, and ModifyCursorOnReplace rebuilds both lists whenever
        /// tempGuideList is null.
        /// </summary>
        protected List<RayXYZ> tempElementEdgeList = null;
        protected List<RayXYZ> tempGuideList = null;
        /// <summary>
        /// True only while UpdateCursor3dUniversalPointerPoints redraws the cursor.
        /// ModifyCursorOnReplace, CursorSnap and UpdateTargetPointOnRefPlane return early while it
        /// is set, so the point written there is not snapped or projected again.
        /// </summary>
        private bool isReplacingCursor;
        /// <summary>
        /// Backing fields for P1, P2 and P3. This class only hands them out and replaces them
        /// through those properties.
        /// </summary>
        Vector3 point1 = new Vector3();
        Vector3 point2 = new Vector3();
        Vector3 point3 = new Vector3();
        /// <summary>
        /// Querschnittsgröße (Breite, Höhe)
        /// </summary>

        protected Vector2 crossSectionSize = new Vector2(0.100, 0.200);
        /// <summary>
        /// Achsen
        /// </summary>
        protected Line3List axisList = new Line3List();
        /// <summary>
        /// Farbe der Cursorlinie
        /// </summary>
        Color cursorLineColor = Color.Black;
        /// <summary>
        /// Read and written only through CursorLineWidth; starts at 1.
        /// </summary>
        int cursorLineWidth = 1;

        /// <summary>
        /// Turns off the base restrictToWorkingPlane, keeps the start view map's ViewMan (null if
        /// it is not a ViewMan3D, because "as" is used), and creates the cursor through the
        /// overridable CreateCursor.
        /// </summary>
        public TorvolioTool3dUniversal(Document doc, BFoil foil, string undoText,
            Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode, PolyType polyType)
            : base(doc, foil, undoText, cursor, exclusiveMode, polyType)
        {
            this.restrictToWorkingPlane = false;
            this.startViewMan = this.StartViewMap.ViewMan as ViewMan3D;
            this.CreateCursor();
        }
        /// <summary>
        /// Runs the base transfer, then stores the snapped and projected targetPoint as the last
        /// transferred point instead of the raw point. When a reference plane exists, it re-centres
        /// the plane on that target.
        /// </summary>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            Tool.Result result = base.TransferPoint(point);
            // Copies values into the existing LastTransferPoint object, so the base class's
            // reference to it stays valid.
            this.LastTransferPoint.CopyValuesFrom(targetPoint);
            if (this.referencePlane != null)
            {
                CorrectReferencePlaneOrientation(targetPoint);
            }
            return result;
        }

        /// <summary>
        /// Empty hook for derived classes; nothing in this class calls it.
        /// </summary>
        protected virtual void ClearTool()
        {
        }
        /// <summary>
        /// Rebuilds referencePlane through the given point with its old normal, and rebuilds both
        /// matrices to match. For example, a plane with normal (0,0,1) and a transferred point
        /// (2,3,5) becomes the plane z=5 with its origin at (2,3,5). It does nothing when there is
        /// no plane or when explizitOrigin shows the correction has already been made.
        /// </summary>
        void CorrectReferencePlaneOrientation(Vector3 point)
        {
            if (this.referencePlane == null)
                    return;
            if (this.explizitOrigin == true)
                return;//Korrektur bereits durchgeführt
            // SetTargetPoint snaps from currentPoint, so currentPoint is set to the point first.
            // The new origin below still comes from point, not from the recomputed targetPoint.
            currentPoint.CopyValuesFrom(point);
            SetTargetPoint(this.currentViewMap as IViewMapGeo);

            // Builds the origin and the normal as new vectors rather than reusing the passed point
            // and the old plane's normal objects.
            Vector3 origin = new Vector3(point);
            Vector3 normal = new Vector3(referencePlane.Normal);
            this.referencePlane = new PlanePN(origin, normal);
            // Assigns through the properties. The forward matrix is then derived from the new
            // inverse, so both describe the same plane system.
            this.ReferenceplaneMatrixInvers = PlanePN.CreateInverseMatrix(origin, normal);
            this.ReferenceplaneMatrix = Matrix34.Invert(this.referencePlaneMatrixInvers);
            explizitOrigin = true;
        }
        /// <summary>
        /// Moves targetPoint and CurrentPoint to the given point, then redraws the cursor in the
        /// current view without snapping again. The flag is cleared in finally, so it is reset even
        /// on the early returns and on exceptions.
        /// </summary>
        private void UpdateCursor3dUniversalPointerPoints(Vector3 pointerSPoint)
        {
            try
            {
                isReplacingCursor = true;
                targetPoint.CopyValuesFrom(pointerSPoint);
                CurrentPoint.CopyValuesFrom(pointerSPoint);
                // When the view is not a Form or is hidden, no redraw happens, but both points
                // have already been updated.
                Form form = this.CurrentViewMap.View as Form;
                if (form == null)
                    return;
                if (form.Visible == false)
                    return;
                // The Graphics object comes from the form and is disposed after the redraw by the
                // using block.
                using (Graphics g = form.CreateGraphics())
                {
                    this.ReplaceCursor(g, this.CurrentViewMap as ViewMapGeo);
                }
            }
            finally { isReplacingCursor = false; }
        }
        /// <summary>
        /// Erstellung eines roofsurface-Buffers.
        /// Vor dem Aufruf des Tools diesen Buffer für alle relevanten roofsurfaces erstellen,
        /// in denen zu snappen ist.
        /// </summary>
        public virtual void CreateRoofSufaceBuffer(bool withDormers)
        {
            // Discards any previous buffer and rebuilds both lists in parallel, so the index of a
            // surface in one list matches the index of its representation in the other.
            try
            {
                this.globalRoofSurfaces = new List<CyRoofSurface>();
                this.globalRoofSurfacesRep = new List<RepRoofSurface>();
                Type type = typeof(BaseDormerShape);
                foreach (IBaseObject baseObject in foil.BaseObjectList)
                {
                    // Only roof surface objects in this tool's foil count, and only those whose
                    // exact type passes the Typelist filter.
                    FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface aec = baseObject as FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface;
                    if (aec != null && this.IsElementTypOK(baseObject))
                    {
                        // With withDormers false, surfaces that have a BaseDormerShape ancestor
                        // are skipped.
                        if (withDormers || aec.FindParent(type) == null)
                        {
                            // Surfaces without geometry or without a parent crease element are
                            // skipped, because the level height comes from that parent's roof
                            // shape.
                            if ((aec).RoofSurface != null && aec.ParentCreaseElement != null)
                            {
                                try
                                {
                                    // Clones the surface lifted by the roof shape's level height,
                                    // so snapping and picking work at absolute heights. For
                                    // example, with GetLevelZ() of 3.0, a polygon point at z 1.2
                                    // becomes z 4.2.
                                    Matrix34 trans = Matrix34.Translation(0, 0,
                                        aec.ParentCreaseElement.ParentRoofShape.GetLevelZ());
                                    CyRoofSurface cyRoofSurface =
                                        AECRoofSurface.SurfacePolyCloneFrom(aec.RoofSurface, trans);
                                    // The tag lets a later pick on the clone be traced back to the
                                    // source element.
                                    cyRoofSurface.Tag = aec;
                                    this.globalRoofSurfaces.Add(cyRoofSurface);
                                    // A surface that fails to clone or to build its representation
                                    // is dropped silently by the empty catch, and the loop goes on
                                    // with the next one.
                                    RepRoofSurface repRoofSurface = new RepRoofSurface(cyRoofSurface, true);
                                    this.globalRoofSurfacesRep.Add(repRoofSurface);
                                }
                                catch
                                {
                                }
                            }
                        }

                    }
                }
            }
            catch (Exception e)
            {
                // Only the stack trace is logged, at debug level. Lists filled up to the failure
                // stay in place.
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
            }
        }
        /// <summary>
        /// Builds the same two lists as CreateRoofSufaceBuffer, but from every selectable BFoil of
        /// the active document, without the Typelist filter and without a per-surface catch. A
        /// single failing surface ends the whole loop and leaves the lists partly filled.
        /// </summary>
        public virtual void CreateRoofSurfaceBufferForAllFoils(bool withDormers)
        {
            try
            {
                this.globalRoofSurfaces = new List<CyRoofSurface>();
                this.globalRoofSurfacesRep = new List<RepRoofSurface>();
                // OfType silently skips foils that are not BFoil and objects that are not
                // BaseRoofSurface.
                foreach (FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface baseRoofSurface in
                    Torvolio.CyCore.Application.ActiveDocument.GetSelectableFoils().OfType<BFoil>().SelectMany(f => f.BaseObjectList.OfType<FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface>()))
                {
                    if (withDormers || baseRoofSurface.FindParent(typeof(BaseDormerShape)) == null)
                    {
                        if ((baseRoofSurface).RoofSurface != null && baseRoofSurface.ParentCreaseElement != null)
                        {
                            Matrix34 trans = Matrix34.Translation(0, 0,
                                baseRoofSurface.ParentCreaseElement.ParentRoofShape.GetLevelZ());
                            CyRoofSurface cyRoofSurface =
                                AECRoofSurface.SurfacePolyCloneFrom(baseRoofSurface.RoofSurface, trans);
                            cyRoofSurface.Tag = baseRoofSurface;
                            this.globalRoofSurfaces.Add(cyRoofSurface);
                            RepRoofSurface repRoofSurface = new RepRoofSurface(cyRoofSurface, true);
                            this.globalRoofSurfacesRep.Add(repRoofSurface);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
            }
        }
        /// <summary>
        /// Compares each axis separately with a tolerance of 0.0001. For example, (1,2,3) and
        /// (1.00005,2,3) match, while (1.0002,2,3) and (1,2,3) do not.
        /// </summary>
        bool IsSamePoint(Vector3 v1, Vector3 v2)
        {
            if (Math.Abs(v1.x - v2.x) > 0.0001)
                return false;
            if (Math.Abs(v1.y - v2.y) > 0.0001)
                return false;
            if (Math.Abs(v1.z - v2.z) > 0.0001)
                return false;
            return true;
        }
        /// <summary>
        /// True only when ray2 runs exactly opposite to ray1 within tolerance. Two copies of the
        /// same edge in the same direction are not detected.
        /// </summary>
        bool IsReversedRay(RayXYZ ray1, RayXYZ ray2)
        {
            if (IsSamePoint(ray1.Org, ray2.End) && IsSamePoint(ray1.End, ray2.Org))
                return true;
            return false;
        }
        /// <summary>
        /// Turns every face contour of the solid into closed segments and keeps a segment only if
        /// no stored segment runs the reverse way. An edge that two neighbouring faces traverse in
        /// opposite directions is therefore kept once. Each new segment is compared against all
        /// stored ones, so the cost grows with the square of the edge count.
        /// </summary>
        List<RayXYZ> GetEdges(Solid solid)
        {
            List<RayXYZ> result = new List<RayXYZ>();
            List<Poly3Ex> list = solid.FacesPolys();
            foreach (Poly3Ex item in list)
            {
                foreach (Poly3 contour in item.Contours)
                {
                    for (int n = 0; n < contour.Points.Count; n++)
                    {
                        // Wraps around so the last point also connects back to the first. A
                        // contour with points A, B, C yields AB, BC and CA.
                        int nnext = n + 1;
                        if (nnext >= contour.Points.Count)
                            nnext = 0;
                        RayXYZ newray = new RayXYZ(true, contour.Points[n], contour.Points[nnext]);
                        bool alreadyExists = false;
                        foreach (RayXYZ ray in result)
                        {
                            if (IsReversedRay(ray, newray))
                            {
                                alreadyExists = true;
                                break;
                            }
                        }
                        if (!alreadyExists)
                            result.Add(newray);
                    }
                }
            }
            return result;
        }
        /// <summary>
        /// Erzeugt aus einem Baukörper alle vorkommenden Kanten
        /// </summary>
        private List<RayXYZ> GetEdges(BConstructionalElement obj)
        {
            try
            {
                if (obj == null)
                    return null;
                List<RayXYZ> result = new List<RayXYZ>();
                foreach (Solid solid in obj.Solids)
                {
                    List<RayXYZ> edges = GetEdges(solid);
                    // GetEdges(Solid) always returns a list here; the null check only guards the
                    // concatenation.
                    if (edges != null)
                        result.AddRange(edges);
                }
                return result;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
                return null;
            }
        }
        /// <summary>
        /// An endless 3D guide is stretched 200 units past each end along its direction; a finite
        /// one keeps its endpoints. For example, P1 (0,0,0) and P2 (1,0,0) give an endless ray from
        /// (-200,0,0) to (201,0,0).
        /// </summary>
        private RayXYZ GetGuideRay(BGuide3D guide3d)
        {
            if (guide3d.Endless == true)
            {
                Vector3 dir = Vector3.Normalize(guide3d.P2 - guide3d.P1) * 200;
                return new RayXYZ(true, guide3d.P1 - dir, guide3d.P2 + dir);
            }
            return new RayXYZ(true, guide3d.P1, guide3d.P2);
        }
        /// <summary>
        /// Builds a ray from P1-200·dir to P1+200·dir. Both ends come from
        /// P1, so the ray is centred on the start point and P2 only sets the
        /// direction. Unlike the 3D overload, a 2D guide is always extended.
        /// </summary>
        private RayXYZ GetGuideRay(BGuide guide)
        {
            // With P1 (0,0,0) and P2 (5,0,0), dir is (200,0,0), giving a ray from (-200,0,0) to
            // (200,0,0).
            Vector3 dir = Vector3.Normalize(guide.P2 - guide.P1) * 200;
            return new RayXYZ(true, guide.P1 - dir, guide.P1 + dir);
        }
        /// <summary>
        /// Clears only the guide list. This is enough to make the next ModifyCursorOnReplace
        /// rebuild both lists, because that method tests tempGuideList for null.
        /// </summary>
        public void ResetElementEdgeBuffer()
        {
            this.tempGuideList = null;
        }
        /// <summary>
        /// Creates both lists fresh, then fills them from this foil's objects. Element edges come
        /// from visible NcElements and from AECElements; guides become rays through GetGuideRay.
        /// Afterwards, subscribers receive the live lists and may add further rays before snapping
        /// uses them.
        /// </summary>
        public virtual void CreateElementEdgeBuffer()
        {
            try
            {
                this.tempElementEdgeList = new List<RayXYZ>();
                this.tempGuideList = new List<RayXYZ>();
                List<RayXYZ> edges;
                foreach (IBaseObject obj in foil.BaseObjectList)
                {
                    BaseObject baseObj = obj as BaseObject;
                    // The NcElement test comes before the AECElement test, so an object that is
                    // both is skipped when hidden. Likewise BGuide3D is tested before BGuide and
                    // gets the 3D conversion.
                    if (baseObj is NcElement)
                    {
                        if (!((NcElement)baseObj).IsHide)
                        {
                            // An object that is not a BConstructionalElement becomes null here,
                            // GetEdges returns null, and nothing is added.
                            edges = GetEdges(baseObj as BConstructionalElement);
                            if (edges != null)
                                this.tempElementEdgeList.AddRange(edges);
                        }
                    }
                    else if (baseObj is AECElement)
                    {
                        edges = GetEdges(baseObj as BConstructionalElement);
                        if (edges != null)
                            this.tempElementEdgeList.AddRange(edges);
                    }
                    else if (baseObj is BGuide3D)
                    {
                        this.tempGuideList.Add(this.GetGuideRay(baseObj as BGuide3D));
                    }
                    else if (baseObj is BGuide)
                    {
                        this.tempGuideList.Add(this.GetGuideRay((BGuide)baseObj));
                    }
                }
                // Both events get the tool's Document and the lists themselves, not copies, so
                // handlers can append to them.
                if (OnAddElementEdges != null)
                    OnAddElementEdges(Document, this.tempElementEdgeList);
                if (OnAddGuides != null && this.tempGuideList != null)
                    OnAddGuides(Document, this.tempGuideList);
            }
            catch (Exception e)
            {
                // On failure, whatever was collected so far stays in the lists, and the lists are
                // no longer null.
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
            }
        }

        /// <summary>
        /// Überprüft ob der Typ des übergebenen obj in der Typliste enthalten ist
        /// </summary>
        public bool IsElementTypOK(object obj)
        {
            // A null Typelist accepts everything. Otherwise the object's runtime type must equal
            // one of the listed Type entries exactly, so subclasses of a listed type are rejected,
            // and entries that are not Type are ignored.
            if (this.typeList == null)
                return true;

            Type objType = obj.GetType();
            foreach (object modeltyp in typeList)
            {
                Type t = modeltyp as Type;
                if (t != null && t == objType)					// is t equal to actual object
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Überprüft den Typ des Elements unter dem Cursor.
        /// </summary>
        public bool IsElementTypOK()
        {
            // Also serves to refresh currAecElement, which UpdateTargetPointOnRefPlane reads for
            // the roof surface. With a null Typelist it returns true before the lookup, so
            // currAecElement stays null. An empty cursor position also counts as OK.
            currAecElement = null;

            if (this.typeList == null)
                return true;
            currAecElement = this.FindParent();
            if (currAecElement == null)
                return true;
            return this.IsElementTypOK(currAecElement);
        }
        /// <summary>
        /// Liefert eine Kante die sich an der aktuellen Position des Cursors befindet
        /// Logischen Kante wird auf die Referenzebene projeziert
        /// </summary>
        public Line3 GetSnapEdge()
        {
            // Uses the tool's current snapInfo and projects the edge onto the reference plane.
            return this.GetSnapEdge(true, snapInfo);
        }
        public Line3 GetSnapEdge(SnapInfo snapInfo)
        {
            return this.GetSnapEdge(true, snapInfo);
        }
        /// <summary>
        /// Liefert eine Kante die sich an der aktuellen Position des Cursors befindet
        /// </summary>
        /// <param name="doProjectToRefPlane">
        /// Wenn TRUE, so wird die logische Kante auf die Referenzebene projeziert.
        /// </param>
        public Line3 GetSnapEdge(bool doProjectToRefPlane, SnapInfo snapInfo)
        {
            // Scans the snap entries in order and uses only Edge and Line entries. A
            // world-coordinate line is used as is; otherwise, in a 2D view, the view-coordinate
            // line is converted to world coordinates. A null or edge-free snapInfo yields null.
            Trace.WriteLine("GetSnapEdge");

			Line3 edgeData = null;
            {
                if (snapInfo != null)
                {
                    foreach (SnapData sd in snapInfo)
                    {
                        Trace.WriteLine(" Distance : " + sd.Distance.ToString());
                        if (sd.Type == SnapData.SnapType.Edge || sd.Type == SnapData.SnapType.Line)
                        {
                            if (sd.SnapLineWC != null)
                            {
                                edgeData = new Line3(new Vector3(sd.SnapLineWC.p1),
                                                                new Vector3(sd.SnapLineWC.p2));
                            }
                            else if (snapInfo.ViewMap is ViewMap2D && sd.SnapLine != null)
                            {
                                // Returns null at once, even if later entries could have given an
                                // edge.
                                ViewMan2D vman = snapInfo.ViewMap.ViewMan as ViewMan2D;
                                if (vman == null)
                                    return null;
                                Line3 line3D = new Line3(new Vector3(sd.SnapLine.p1),
                                                                        new Vector3(sd.SnapLine.p2));
                                // Converts the 2D view line, lifted to 3D as given, into world
                                // coordinates through the 2D ViewMan.
                                edgeData = vman.ViewManCtoWC(line3D);
                            }
                            // When projection is requested, the loop stops at the first edge that
                            // could be converted, and a failed projection returns the unprojected
                            // edge. When projection is not requested, the loop also stops at the
                            // first converted edge and returns it unprojected.
                            if (edgeData != null && doProjectToRefPlane)
                            {
                                Line3 ns = GetEdgeOnPlane(this, edgeData);
                                if (ns == null)
                                    break;
                                else
                                {
                                    edgeData = ns;
                                    break;
                                }
                            }
                            if (edgeData != null)
                                break;
                        }
                    }
                }
            }
            return edgeData;
        }
        /// <summary>
        /// Returns a copy of the world position of the first Point entry, or null when there is
        /// none or snapInfo is null. Entries of other types before it are skipped.
        /// </summary>
        public Vector3 GetSnapPoint(SnapInfo snapInfo)
        {
            Trace.WriteLine("GetSnapPoint");
            if (snapInfo != null)
            {
                foreach (SnapData sd in snapInfo)
                {
                    Trace.WriteLine(" Distance : " + sd.Distance.ToString());
                    if (sd.Type == SnapData.SnapType.Point)
                        return new Vector3(sd.SnapPointWC);
                }
            }
            return null;
        }
        /// <summary>
        /// Liefert die übergebene Kante, auf die Referenzebene des Tools projiziert
        /// </summary>
        public static Line3 GetEdgeOnPlane(TorvolioTool3dUniversal tool, Line3 edge)
        {
            try
            {
                if (tool.Referenceplane == null)
                    return null;
                double dist1 = tool.Referenceplane.DistanceToPoint(edge.p1);
                double dist2 = tool.Referenceplane.DistanceToPoint(edge.p2);
                // Both candidate lines are offset by this 0.001 along the normal before one of
                // them is returned.
                Vector3 normale3D = tool.Referenceplane.Normal * 0.001;

                Vector3 corrline_p1 = edge.p1 - tool.Referenceplane.Normal * dist1;
                Vector3 corrline_p2 = edge.p2 - tool.Referenceplane.Normal * dist2;

                double dist = tool.Referenceplane.DistanceToPoint(tool.TargetPoint);
                Vector3 pt = tool.TargetPoint - tool.Referenceplane.Normal * dist;
                // The foot pl is reached by walking lambda along the unit direction from
                // corrline_p1, so lambda is used as a length along the line.
                double lamda = Vector3.GetLambdaPlumb(corrline_p1, corrline_p2, pt);
                Vector3 pl = corrline_p1 + Vector3.Normalize(corrline_p2 - corrline_p1) * lamda;
                Vector3 d = pt - pl;
                Vector3 newCorrline_p1 = corrline_p1 + d;
                Vector3 newCorrline_p2 = corrline_p2 + d;

                corrline_p1 += normale3D;
                corrline_p2 += normale3D;

                newCorrline_p1 += normale3D;
                newCorrline_p2 += normale3D;
                // The threshold is 0.001 in world units on the length of d.
                if (d.Length > 0.001)
                    return new Line3(corrline_p1, corrline_p2);
                return new Line3(newCorrline_p1, newCorrline_p2);
            }
            catch (Exception e)
            {
                // Logged without a source object because the method is static. GetSnapEdge treats
                // the null result as a failed projection and keeps the unprojected edge.
                Logging.Log(null, e.StackTrace, LoggingType.Debug);
                return null;
            }
        }

        /// <summary>
        /// Redraws the dynamic content first and the cursor second, in every view.
        /// </summary>
        public virtual void ShowCursorInAllViews()
        {
            UpdateAllViews(ViewUpdateReason.DrawDynamicFast);
            UpdateAllViews(ViewUpdateReason.UpdateCursor);
        }
        /// <summary>
        /// Kann in abgeleiteten Klassen den Cursorstil bei Tastendruck ändern
        /// </summary>
        public virtual bool ChangeCursorStyle(Keys keyCode)
        {
            return false;
        }
        /// <summary>
        /// Called from the constructor. An override that creates another cursor type makes
        /// UniversalCursor3D return null, and CursorSnap then never snaps.
        /// </summary>
        public virtual void CreateCursor()
        {
            this.cursor = new Cursor3dUniversal(this);
        }

        /// <summary>
        /// Records the axis length, then builds the bar matrix. Without a plane the endpoints are
        /// used directly. Otherwise they are moved into the plane system and, unless the axis is
        /// almost perpendicular to the plane (in-plane length 1e-8 or less), flattened to z=0 there
        /// before the matrix is built and combined with referencePlaneMatrix. For example, in a
        /// plane system equal to world, the axis (0,0,1)-(3,4,2) becomes (0,0,0)-(3,4,0), a bar of
        /// length 5, while axisLenght keeps about 5.10.
        /// </summary>
        public virtual Matrix34 GetBarMatrix(Line3 axis)
        {
            axisLenght = axis.Length;
            if (this.referencePlane == null)
                return Matrix34.FromTwoPoints(axis.p1, axis.p2);
            Vector3 a = this.referencePlaneMatrixInvers.MultPoint(axis.p1);
            Vector3 b = this.referencePlaneMatrixInvers.MultPoint(axis.p2);
            // Tests only the x and y of b-a in the plane system. A purely vertical axis keeps its
            // z values, because flattening it would collapse both points into one.
            if (new Vector2(b - a).Length > 0.00000001)
            {
                a.z = 0.0;
                b.z = 0.0;
            }
            return Matrix34.FromTwoPoints(a, b) * this.referencePlaneMatrix;
        }
        /// <summary>
        /// Empty hooks for derived classes around inserting an element; this class itself does not
        /// call them.
        /// </summary>
        protected virtual void OnBeforeInsertToDocument(AECElement aec) { }
        protected virtual void OnAfterInsertToDocument(AECElement aec) { }
        /// <summary>
        /// Returns the element under the cursor for this tool, or null.
        /// </summary>
        public AECElement FindParent()
        {
            return FindParent(this);
        }
        /// <summary>
        /// Gibt das Element zurück, das sich im letzten SnapContainer befindet
        /// </summary>
        public static AECElement FindParent(Tool theTool)
        {
            // Same lookup as FindParentObj, but a result that is not an AECElement, such as a
            // guide, becomes null.
            return FindParentObj(theTool) as AECElement;
        }

        /// <summary>
        /// In a 3D view, takes the first snap entry with a 3D object and looks up its root's GUID
        /// in the document, so a hit on a sub-part yields the top-level object, which may be any
        /// BaseObject. In other views, takes the owner of the first entry whose owner is an
        /// AECElement. Returns null when snapInfo is null or empty, or when no entry matches.
        /// </summary>
        public static object FindParentObj(Tool theTool)
        {
            SnapInfo snapInfo = theTool.SnapInfo;
            if (snapInfo != null && snapInfo.Count > 0)
            {
                if (theTool.CurrentViewMap is ViewMap3D)
                {
                    foreach (SnapData sd in snapInfo)
                    {
                        if (sd.SnapObject3D != null)
                            return theTool.Document.FindBaseObjectByGuid(sd.SnapObject3D.Root.GUID) as BaseObject;
                    }
                }
                else
                {
                    foreach (SnapData sd in snapInfo)
                    {
                        if (sd.SnapObject != null && sd.SnapObject.Owner is AECElement)
                            return sd.SnapObject.Owner as AECElement;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// Default for tools without a distance input: reports 0 and false.
        /// </summary>
        public virtual bool GetDistance(out double dis)
        {
            dis = 0;
            return false;
        }
        /// <summary>
        /// Default for tools without a distance input: ignores the value and reports false.
        /// </summary>
        public virtual bool SetDistance(double dis)
        {
            return false;
        }
        /// <summary>
        /// Returns the foot of the perpendicular from point onto the infinite line through lineP1
        /// and lineP2; u is not clamped, so the result can lie outside the segment. For example,
        /// for the line (0,0,0)-(2,0,0) and point (1,3,0), u is 2/4 = 0.5, giving (1,0,0). Returns
        /// null when the squared line length is below 1e-10.
        /// </summary>
        public static Vector3 PerpendicularPoint(Vector3 lineP1, Vector3 lineP2, Vector3 point)
        {
            double u, x, y, z, vx, vy, vz, lendodp;
            vx = lineP2.x - lineP1.x;
            vy = lineP2.y - lineP1.y;
            vz = lineP2.z - lineP1.z;
            lendodp = ((vx * vx) + (vy * vy) + (vz * vz));
            if (lendodp < 0.0000000001)
                return null;
            u = ((point.x - lineP1.x) * vx +
                  (point.y - lineP1.y) * vy + (point.z - lineP1.z) * vz) / lendodp;
            x = lineP1.x + u * vx;
            y = lineP1.y + u * vy;
            z = lineP1.z + u * vz;
            return new Vector3(x, y, z);
        }
        /// <summary>
        /// Re-inserts every object into the view managers first, then clears each object's
        /// selection in every ViewMan. When screen updates are requested for a non-empty list, the
        /// views are disabled to accumulate updates, and re-enabled in finally only if the disable
        /// call reported true.
        /// </summary>
        public static void DeSelectObjects(bool updateScreen, Document doc, BaseObjectCollList selectedObj)
        {
            //Objektliste darf nur die selektierten Bauteile enthalten
            if (selectedObj == null)
                return;
            bool atWorkRendering = false;
            if (updateScreen && selectedObj.Count > 0)
                atWorkRendering = doc.DisableAllViewMans((ViewManEnableToggleFlags.AccumulateUpdates |
                    ViewManEnableToggleFlags.AccumulateUpdates));
            try
            {
                foreach (IBaseObject obj in selectedObj)
                {
                    BaseObject baseObj = obj as BaseObject;
                    doc.ViewManInsert(baseObj, true);
                }
                foreach (IBaseObject obj in selectedObj)
                {

                    BaseObject baseObj = obj as BaseObject;
                    foreach (ViewMan vm in doc.ViewManContainer)
                    {
                        baseObj.IsSelected = false;
                        baseObj.Deselect(vm);
                    }
                }
            }
            finally
            {
                if (atWorkRendering)
                    doc.EnableAllViewMans(true);
            }
        }
        /// <summary>
        /// Snaps in place, because currentPoint is passed as both input and output. The result is
        /// then copied into a new targetPoint and projected onto the plane. Since targetPoint is a
        /// new object on every call, anything still holding the previous one no longer sees
        /// updates.
        /// </summary>
        protected virtual void SetTargetPoint(IViewMapGeo viewMap)
        {
            CursorSnap(viewMap, snapInfo, currentPoint, currentPoint);
            targetPoint = new Vector3(currentPoint);
            UpdateTargetPointOnRefPlane(viewMap, ref targetPoint, snapInfo);
        }
        /// <summary>
        /// based on 3D
        /// </summary>
        protected virtual void SetTargetPoint(IViewMapGeo viewMap, SnapInfo paraSnapInfo,
                                                Vector3 paraCurrentPoint, Vector3 paraTargetPoint)
        {
            CursorSnap(viewMap, paraSnapInfo, paraCurrentPoint, paraTargetPoint);
            Vector3 pOld = paraTargetPoint;
            UpdateTargetPointOnRefPlane(viewMap, ref paraTargetPoint, paraSnapInfo);
            pOld.CopyValuesFrom(paraTargetPoint);
        }
        /// <summary>
        /// With a plane: in a 3D view with snaps, the target is currentPoint dropped onto the plane
        /// along the normal; otherwise it is currentPoint moved along the view direction onto the
        /// plane. Then the roof surface comes from the element under the cursor or, in 2D, from
        /// picking the buffer. Without a plane: in a 2D view the roof hit point becomes the target;
        /// in 3D the target is unchanged. It reads the field currentPoint, not the caller's point.
        /// </summary>
        void UpdateTargetPointOnRefPlane(IViewMapGeo viewMap, ref Vector3 paraTargetPoint, SnapInfo paraSnapInfo)
        {
            if (isReplacingCursor)
                return;
            if (this.referencePlane != null)
            {
                if (viewMap is ViewMap3D && paraSnapInfo != null && paraSnapInfo.Count > 0)
                {
                    Point pClick = this.CurrentViewMap.WCtoDC(currentPoint);
                    Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(pClick);
                    // For example, with plane z=0, normal (0,0,1) and currentPoint (2,3,1.5) at
                    // distance 1.5, the target becomes (2,3,0).
                    paraTargetPoint = new Vector3(currentPoint);
                    double distRp = referencePlane.DistanceToPoint(paraTargetPoint);
                    paraTargetPoint = paraTargetPoint - referencePlane.Normal * distRp;
                }
                else
                {
                    Point pClick = this.CurrentViewMap.WCtoDC(currentPoint);
                    Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(pClick);
                    // Stores where the view ray from the camera meets the plane in the field
                    // interPoint. The target itself comes from the next line, which moves
                    // currentPoint along the view direction; it stays unchanged when that
                    // intersection is null.
                    interPoint = referencePlane.Intersection(viewRay.origin, viewRay.origin + viewRay.direction);
                    Vector3 proj = referencePlane.Intersection(currentPoint, currentPoint + viewRay.direction);
                    if (proj != null)
                        paraTargetPoint = proj;
                }
                // currAecElement is whatever the last IsElementTypOK() call found. Its own
                // RoofSurface is used here, not a level-shifted clone from the buffer, and it is
                // tagged with its element.
                FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface baseRoofSurface = this.currAecElement as FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface;
                if(baseRoofSurface != null)
                {
                    this.currentRoofSurface = baseRoofSurface.RoofSurface;
                    if (this.currentRoofSurface != null)
                        this.currentRoofSurface.Tag = baseRoofSurface;
                }
                else if (viewMap is ViewMap2D && this.GlobalRoofSurfaces != null &&
                      this.GlobalRoofSurfaces.Count > 0)
                {
                    // Only in a 2D view with a filled buffer and no roof element under the cursor:
                    // picks the roof along the view ray. The hit point is not used as the target
                    // in this branch.
                    Vector3 vOut = new Vector3();
                    Point pClick = this.CurrentViewMap.WCtoDC(currentPoint);
                    Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(pClick);
                    this.currentRoofSurface = PointerRoofSurface(viewRay, ref vOut);
                }
                Trace.WriteLine("SetTargetPoint(" + viewMap.ToString() + ")" + paraTargetPoint.ToString());
                return;
            }
            else
            {
                // Without a plane, a 2D view takes the roof hit point as the target. A null pick
                // result still sets currentRoofSurface to null, so a stale surface is not kept.
                if (viewMap is ViewMap2D)
                {
                    if (this.GlobalRoofSurfaces != null && this.GlobalRoofSurfaces.Count > 0)
                    {
                        Vector3 vOut = new Vector3();
                        Point pClick = this.CurrentViewMap.WCtoDC(currentPoint);
                        Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(pClick);
                        this.currentRoofSurface = PointerRoofSurface(viewRay, ref vOut);
                        if (vOut != null)
                            paraTargetPoint.CopyValuesFrom(vOut);
                    }
                    Trace.WriteLine("SetTargetPoint(ViewMap2D)" + paraTargetPoint.ToString());
                }
                else if (viewMap is ViewMap3D)
                {
                    Trace.WriteLine("SetTargetPoint(ViewMap3D)" + paraTargetPoint.ToString());
                }
            }
        }
        /// <summary>
        /// Picks the buffered roof surface under currentPoint along the view ray and leaves the
        /// target point alone. With no buffer, or an empty one, the previous currentRoofSurface is
        /// kept.
        /// </summary>
        public void SetCurrentRoofSurfaceUnderCursor()
        {
            if(this.GlobalRoofSurfaces != null && this.GlobalRoofSurfaces.Count > 0)
            {
                Vector3 vOut = new Vector3();
                Point pClick = this.CurrentViewMap.WCtoDC(currentPoint);
                Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(pClick);
                this.currentRoofSurface = PointerRoofSurface(viewRay, ref vOut);
                if(this.currentRoofSurface == null)
                    Trace.WriteLine("SetTargetPoint_2:currenRoofSurface == null");
            }
        }
        /// <summary>
        /// Intersects secondedge with every ray in the list, using tolerances 0.0001 and 1e-05, and
        /// keeps the hit closest to firstpoint. distmin returns that distance, or 1e99 with a null
        /// result when nothing intersects, so a "dist &lt; radius" test then fails. One result
        /// vector is reused across hits.
        /// </summary>
        Vector3 NearestIntersection(List<RayXYZ> firstedgelist, RayXYZ secondedge, Vector3 firstpoint, ref double distmin)
        {
            double dist;
            distmin = 1e99;
            Vector3 proj = null;
            foreach (RayXYZ ray in firstedgelist)
            {
                Vector3 intersect = RayXYZ.InterSectionTwoLines(secondedge, ray, 0.0001, 1e-05);
                if (intersect != null)
                {
                    dist = firstpoint.GetDistanceTo(intersect);
                    if (dist < distmin)
                    {
                        if (proj == null)
                            proj = new Vector3(intersect);
                        else
                            proj.CopyValuesFrom(intersect);
                        distmin = dist;
                    }
                }
            }
            return proj;
        }
        /// <summary>
        /// Like the other overload, but uses maxdistance as the first tolerance and ranks hits by
        /// the negated dist output of PlumbPoint. The hit with the largest dist wins, and its
        /// negated value is reported in distmin.
        /// </summary>
        Vector3 NearestIntersection(List<RayXYZ> firstedgelist, RayXYZ secondedge, Vector3 firstpoint,
                                                                                    double maxdistance, ref double distmin)
        {
            double dist = 0;
            distmin = 1e99;
            Vector3 proj = null;
            foreach (RayXYZ ray in firstedgelist)
            {
                Vector3 intersect = RayXYZ.InterSectionTwoLines(secondedge, ray, maxdistance, 1e-05);
                if (intersect != null)
                {
                    Vector3.PlumbPoint(intersect, ray.Org, ray.Org + ray.End, ref dist);
                    if (-dist < distmin)
                    {
                        if (proj == null)
                            proj = new Vector3(intersect);
                        else
                            proj.CopyValuesFrom(intersect);
                        distmin = -dist;
                    }
                }
            }
            return proj;
        }

        /// <summary>
        /// Turns the pixel snap radius from the settings into a world length at the cursor. In 3D,
        /// currentPoint is dropped onto the view ray through its pixel, and that foot onto the ray
        /// through the pixel shifted right by the radius; their distance, at least 0.0005, is the
        /// radius at the cursor's depth. In other geometric views it is the world distance between
        /// pixels (0,0) and (radius,0); for example 10 pixels at 0.01 units per pixel gives 0.1.
        /// Returns 0 otherwise or on error, which disables snapping.
        /// </summary>
        public double GetWourldSnapRadius()
        {
            try
            {
                int distPC = Torvolio.CyCore.Application.Settings.Snap.SnapRadius;
                double distWC = 0;
                ViewMapGeo viewMap = this.CurrentViewMap as ViewMapGeo;
                if (this.CurrentViewMap is ViewMap3D)
                {
                    Point towork = this.CurrentViewMap.WCtoDC(currentPoint);
                    Point p1 = new Point(towork.X + distPC, towork.Y);
                    Ray ray1 = viewMap.GetViewRay(towork);
                    Ray ray = viewMap.GetViewRay(p1);
                    double dist = 0;
                    Vector3 res1 = Vector3.PlumbPoint(currentPoint, ray1.origin, ray1.origin + ray1.direction, ref dist);
                    Vector3 rescursor = Vector3.PlumbPoint(res1, ray.origin, ray.origin + ray.direction, ref dist);
                    if (rescursor != null)
                        distWC = Util.Max(0.0005, res1.GetDistanceTo(rescursor));
                }
                else if (viewMap != null)
                {
                    Vector3 zero = viewMap.DCtoWC(new Point(0, 0));
                    distWC = viewMap.DCtoWC(new Point(distPC, 0)).GetDistanceTo(zero);
                }
                return distWC;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
                return 0;
            }
        }
        /// <summary>
        /// Copies the coordinates into the existing currentPoint object, so other references to it
        /// keep seeing the current position.
        /// </summary>
        protected void SetCurrentPointCoords(Vector3 pt)
        {
            currentPoint.CopyValuesFrom(pt);
        }
        /// <summary>
        /// Intersects the view ray through paraCurrentPoint's pixel with the reference plane and
        /// writes the hit into paraTargetPoint. Without a plane, it tries PlanePN(0,0,0,0,0,1),
        /// then (0,0,0,0,1,0), then (0,0,0,1,0,0), and the first that returns a hit wins. Returns
        /// false when nothing is hit or on error.
        /// </summary>
        bool TransferPoint(IViewMapGeo paraViewMap, SnapInfo paraSnapInfo, Vector3 paraCurrentPoint,
                                                                Vector3 paraTargetPoint)
        {
            try
            {
                Point pClick = paraViewMap.WCtoDC(paraCurrentPoint);
                Ray viewRay = (paraViewMap as ViewMapGeo).GetViewRay(pClick);
                if (this.referencePlane == null)
                {
                    Vector3 posHit = new PlanePN(0, 0, 0, 0, 0, 1).Intersection(viewRay.origin, viewRay.origin + viewRay.direction);
                    if (posHit != null)
                    {
                        paraTargetPoint.CopyValuesFrom(posHit);
                        return true;
                    }
                    posHit = new PlanePN(0, 0, 0, 0, 1, 0).Intersection(viewRay.origin, viewRay.origin + viewRay.direction);
                    if (posHit != null)
                    {
                        paraTargetPoint.CopyValuesFrom(posHit);
                        return true;
                    }
                    posHit = new PlanePN(0, 0, 0, 1, 0, 0).Intersection(viewRay.origin, viewRay.origin + viewRay.direction);
                    if (posHit != null)
                    {
                        paraTargetPoint.CopyValuesFrom(posHit);
                        return true;
                    }
                    return false;
                }
                // This local interPoint hides the field of the same name, so the field is not
                // updated by this method.
                Vector3 interPoint = referencePlane.Intersection(viewRay.origin, viewRay.origin + viewRay.direction);
                if (interPoint != null)
                {
                    paraTargetPoint.CopyValuesFrom(interPoint);
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
                return false;
            }
        }
        /// <summary>
        /// Snaps paraTargetPoint to an intersection of the snapped line with a buffered edge or
        /// guide within the world snap radius. It acts only in a 3D view with snap entries, and
        /// returns true when it moved the point.
        /// </summary>
        bool CursorSnap(IViewMapGeo paraViewMap, SnapInfo paraSnapInfo, Vector3 paraCurrentPoint,
                                                                        Vector3 paraTargetPoint)
        {
            try
            {
                if (isReplacingCursor)
                    return false;
                if (this.UniversalCursor3D == null)
                    return false;
                // Both intersection indicators are cleared before the buffer checks, so they stay
                // off whenever this call does not snap.
                this.UniversalCursor3D.CursorFlags &= ~Cursor3dUniversalFlags.crossWireBox;
                UniversalCursor3D.CrossWireOnIntersection = false;
                if (tempElementEdgeList == null)
                    return false;
                // Gives up when there is nothing to intersect with.
                if (tempElementEdgeList.Count < 1 && tempGuideList.Count < 1)
                    return false;
                if (paraSnapInfo != null)
                    Trace.WriteLine(" Snapcount: "+paraSnapInfo.Count.ToString());
                if (paraSnapInfo != null && paraSnapInfo.Count > 0 && paraViewMap is ViewMap3D)
                {
                    // The snapped object decides the path: a 3D guide is intersected directly;
                    // otherwise the snapped edge or point is used.
                    BGuide3D guide3d = FindParentObj(this) as BGuide3D;
                    // Computed once and used by every radius test below.
                    double distWC = GetWourldSnapRadius();

                    if (guide3d != null)
                    {
                        double dist = 0;
                        // Element edges are tried before guides, so an edge intersection within
                        // the radius wins even when a guide intersection is closer.
                        RayXYZ ray = GetGuideRay(guide3d);
                        //Hier keine Prüfungen, ob der Guide auf der Dachbene liegt
                        Vector3 intersect = NearestIntersection(tempElementEdgeList,
                                                            ray, paraCurrentPoint, ref dist);
                        Trace.WriteLine("Cursor auf Guide, distance zu Bauteilkante: " + dist.ToString());
                            if (intersect != null && dist < distWC)
                            {
                                paraTargetPoint.CopyValuesFrom(intersect);
                                this.UniversalCursor3D.CursorFlags |= Cursor3dUniversalFlags.crossWireBox;
                                UniversalCursor3D.CrossWireOnIntersection = true;
                                return true;
                            }
                            intersect = NearestIntersection(tempGuideList,
                                                                ray, paraCurrentPoint, ref dist);
                            if (intersect != null && dist < distWC)
                            {
                                paraTargetPoint.CopyValuesFrom(intersect);
                                this.UniversalCursor3D.CursorFlags |= Cursor3dUniversalFlags.crossWireBox;
                                UniversalCursor3D.CrossWireOnIntersection = true;
                                return true;
                            }
                    }
                    else
                    {
                        // Asks for the edge without projection, so it is intersected at its true
                        // 3D position.
                        Line3 edge3d = this.GetSnapEdge(false, paraSnapInfo);
                        if (edge3d != null)
                        {
                            RayXYZ ray = new RayXYZ(true, edge3d.p1, edge3d.p2);
                            Trace.WriteLine("Snapedge: " + edge3d.ToString());
                            if (Cursorintersection(paraCurrentPoint, paraTargetPoint, distWC, ray))
                                return true;
                        }
                        else
                        {
                            // With no snapped edge, a snapped point is taken as is. It turns on
                            // the box indicator but not CrossWireOnIntersection.
                            Vector3 pt = this.GetSnapPoint(paraSnapInfo);
                            if (pt != null)
                            {
                                paraTargetPoint.CopyValuesFrom(pt);
                                this.UniversalCursor3D.CursorFlags |= Cursor3dUniversalFlags.crossWireBox;
                                return true;
                            }
                        }
                    }
                }
                return false;
            }
            catch (Exception e)
            {
                Logging.Log(this, e.StackTrace, LoggingType.Debug);
                return false;
            }
        }
        /// <summary>
        /// Intersects the ray with the element edges and then with the guides. Each hit within
        /// distWC overwrites paraTargetPoint, so when both qualify the guide hit wins. Returns true
        /// when at least one hit was used.
        /// </summary>
        bool Cursorintersection(Vector3 paraCurrentPoint, Vector3 paraTargetPoint, double distWC, RayXYZ ray)
        {
            double dist = 0;
            int linescount = 0;
            Vector3 intersect = NearestIntersection(tempElementEdgeList,
                                            ray, paraCurrentPoint, ref dist);
            if (intersect != null && dist < distWC)
            {
                paraTargetPoint.CopyValuesFrom(intersect);
                this.UniversalCursor3D.CursorFlags |= Cursor3dUniversalFlags.crossWireBox;
                Trace.WriteLine("Cursor3dUniversalFlags.crossWireBox");
                UniversalCursor3D.CrossWireOnIntersection = true;
                linescount++;
            }
            intersect = NearestIntersection(tempGuideList,
                                                ray, paraCurrentPoint, ref dist);
            if (intersect != null && dist < distWC)
            {
                paraTargetPoint.CopyValuesFrom(intersect);
                this.UniversalCursor3D.CursorFlags |= Cursor3dUniversalFlags.crossWireBox;
                Trace.WriteLine("Cursor3dUniversalFlags.crossWireBox");
                UniversalCursor3D.CrossWireOnIntersection = true;
                linescount++;
            }
            if (linescount == 0)
                Trace.WriteLine("Cursor3dUniversalFlags.crossWireBox" + " *** not found");
            return linescount != 0;
        }
        /// <summary>
        /// Ignored while the cursor is being redrawn internally. Rebuilds the edge buffer when the
        /// guide list is null, then lets the base class update the cursor, and only then computes
        /// the target from the currentPoint and snapInfo as they stand after that call.
        /// </summary>
        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            if (isReplacingCursor)
                return;
            if (this.tempGuideList == null)
                CreateElementEdgeBuffer();
            base.ModifyCursorOnReplace(viewMap);
            Trace.WriteLine("Cursor3dUniversal.ModifyCursorOnReplace");
            SetTargetPoint(viewMap);
        }
        /// <summary>
        /// In a 2D view, computes the target and restarts the tool polygon with it as the only
        /// point, reporting stepCount 1. Other views report 0 and leave the polygon untouched.
        /// </summary>
        protected void GetPlaneNextStep(ref int stepCount)
        {
            if (this.CurrentViewMap is ViewMap2D)
            {
                SetTargetPoint(this.CurrentViewMap as ViewMapGeo);
                stepCount = 1;
                Poly.Points.Clear();
                Poly.Points.Add(targetPoint);
                return;
            }
            stepCount = 0;
        }
        /// <summary>
        /// Sets a plane only when none exists; returns false if one is already set. The first snap
        /// entry that carries a plane gives it, through that entry's world snap point. Otherwise,
        /// in a 2D view, the plane faces the view direction through currentPoint, unless a buffered
        /// roof surface is hit, whose plane through the hit point is used instead. Every path
        /// clears the tool polygon, and a new plane resets explizitOrigin, so the next transfer
        /// re-centres it.
        /// </summary>
        protected virtual bool SetReferencePlane(Vector3 point)
        {
            if (this.referencePlane == null)
            {
                SnapInfo si = snapInfo;
                if (si != null && si.Count > 0)
                {
                    for (int i = 0; i < si.Count; ++i)
                    {
                        if (si[i].SnapPlane != null)
                        {
                            Plane p = si[i].SnapPlane;
                            Poly.Points.Clear();
                            // Clones the normal and the snap point so the plane does not share
                            // these vectors with the snap data.
                            Vector3 normal = p.Normal.Clone() as Vector3;
                            Vector3 planePoint = si[i].SnapPointWC.Clone() as Vector3;
                            this.referencePlane = new PlanePN(planePoint, normal);
                            this.referencePlaneMatrixInvers = PlanePN.CreateInverseMatrix(planePoint, normal);
                            this.referencePlaneMatrix = Matrix34.Invert(this.referencePlaneMatrixInvers);
                            this.explizitOrigin = false;
                            return true;
                        }
                    }
                }
                if (si != null && si.ViewMap is ViewMap2D)
                {
                    if (si.ViewMap.ViewMan is ViewManTopView)
                    {
                        // In a top view, the caller's point takes the working plane's height. The
                        // plane below is built from currentPoint, so this height reaches only the
                        // caller's point, unless a roof hit overwrites it.
                        point.z = base.Foil.WorkingPlane.PlanePoint.z;
                    }
                    Vector3 newRefPoint = currentPoint;
                    Point pClick = this.CurrentViewMap.WCtoDC(newRefPoint);
                    Ray viewRay = (this.CurrentViewMap as ViewMapGeo).GetViewRay(pClick);

                    Poly.Points.Clear();
                    // The default 2D plane is perpendicular to the view ray through the cursor
                    // pixel.
                    this.referencePlane = new PlanePN(newRefPoint, Vector3.Normalize(viewRay.direction));
                    if (this.globalRoofSurfaces != null && this.globalRoofSurfaces.Count > 0)
                    {
                        Vector3 vOut = new Vector3();
                        CyRoofSurface surf = PointerRoofSurface(viewRay, ref vOut);
                        if (surf != null)
                        {
                            Plane p = surf.GetPolygonPlane();
                            // The roof hit replaces the default plane, and its point is written
                            // back into the caller's point.
                            this.referencePlane = new PlanePN(vOut, p.Normal);
                            point.CopyValuesFrom(vOut);
                        }
                    }
                    // Both matrices are rebuilt from whichever plane was chosen.
                    this.referencePlaneMatrixInvers = this.referencePlane.CreateInverseMatrix();
                    this.referencePlaneMatrix = Matrix34.Invert(this.referencePlaneMatrixInvers);
                    this.explizitOrigin = false;
                    return true;
                }
                this.Poly.Points.Clear();
            }
            return false;
        }
        /// <summary>
        /// Picks among the buffered clones through PickRoofSurfaceGlobal, which writes the hit
        /// point into vOut. It returns the picked element's own RoofSurface, not the clone, tagged
        /// with that element, or null when nothing is picked.
        /// </summary>
        private CyRoofSurface PointerRoofSurface(Ray viewRay, ref Vector3 vOut)
        {
            AECRoofSurface nearStruct =
                BaseRoofShape.PickRoofSurfaceGlobal(this.globalRoofSurfaces, viewRay, ref vOut);
            if (nearStruct != null)
            {
                CyRoofSurface surf = nearStruct.RoofSurface;
                if(surf != null)
                    surf.Tag = nearStruct;
                return surf;
            }
            return null;
        }
        /// <summary>
        /// Calls the base transfer directly, bypassing this class's override, so LastTransferPoint
        /// keeps the raw point and the plane origin is not moved.
        /// </summary>
        protected void Cursor3dUniversalTransferPoint(Vector3 point)
        {
            base.TransferPoint(point);
        }
        /// <summary>
        /// The axes list; the setter replaces the whole list object.
        /// </summary>
        public Line3List AxisList
        {
            get { return axisList; }
            set { axisList = value; }
        }
        public Line3 RefEdge
        {
            get { return this.refEdge; }
            set { this.refEdge = value; }
        }
        /// <summary>
        /// Read-only; holds the length recorded by the last GetBarMatrix call.
        /// </summary>
        public double AxisLength
        {
            get { return this.axisLenght; }
        }
        /// <summary>
        /// Exposes the base undo text read-only.
        /// </summary>
        public string UndoTextRef
        {
            get { return this.undoText; }
        }

        /// <summary>
        /// Exposes the base foil read-only; this foil is the one the edge and roof buffers are
        /// built from.
        /// </summary>
        public BFoil FoilRef
        {
            get { return this.foil; }
        }

        /// <summary>
        /// The number of points taken so far (the points of the tool's polygon).
        /// </summary>
        public int Count
        {
            get { return this.Poly.PointCount; }
        }
        /// <summary>
        /// The setters replace the stored vector objects rather than copying values into them.
        /// </summary>
        public Vector3 P1
        {
            get { return point1; }
            set { point1 = value; }
        }
        public Vector3 P2
        {
            get { return this.point2; }
            set { point2 = value; }
        }
        public Vector3 P3
        {
            get { return this.point3; }
            set { point3 = value; }
        }
        /// <summary>
        /// Breite des Querschnitts
        /// </summary>
        public double CrossSectionWidth
        {
            // Reads and writes the x component of crossSectionSize.
            get { return this.crossSectionSize.x; }
            set { crossSectionSize.x = value; }
        }
        /// <summary>
        /// Höhe des Querschnitts
        /// </summary>
        public double CrossSectionHeight
        {
            // Reads and writes the y component of crossSectionSize.
            get { return this.crossSectionSize.y; }
            set { crossSectionSize.y = value; }
        }
        /// <summary>
        /// Der berechnete Zielpunkt im WC-System
        /// </summary>
        public Vector3 TargetPoint
        {
            // The setter replaces the object, and SetTargetPoint(IViewMapGeo) replaces it again on
            // its next run.
            get { return this.targetPoint; }
            set { this.targetPoint = value; }
        }
        /// <summary>
        /// StartViewMan zeigt das ViewMan des ersten Rendering an
        /// </summary>
        public ViewMan3D StartViewMan
        {
            get { return this.startViewMan; }
        }
        /// <summary>
        /// Referenzebene des Cursors
        /// </summary>
        public PlanePN Referenceplane
        {
            // The setter changes only the plane. It does not rebuild the two matrices or reset
            // explizitOrigin, as SetReferencePlane does.
            get { return this.referencePlane; }
            set { this.referencePlane = value; }
        }
        /// <summary>
        /// Liefert ein 3D-Cursor Objekt
        /// </summary>
        public Cursor3dUniversal UniversalCursor3D
        {
            // Null when the cursor is not a Cursor3dUniversal.
            get { return cursor as Cursor3dUniversal; }
        }

        /// <summary>
        /// Matrix vom System der Referenzebene ins WC
        /// </summary>
        public Matrix34 ReferenceplaneMatrix
        {
            // Set independently of ReferenceplaneMatrixInvers; only the plane methods keep the two
            // inverse to each other.
            get { return this.referencePlaneMatrix; }
            set { this.referencePlaneMatrix = value; }
        }
        /// <summary>
        /// Matrix vom WC ins System der Referenzebene
        /// </summary>
        public Matrix34 ReferenceplaneMatrixInvers
        {
            get { return this.referencePlaneMatrixInvers; }
            set { this.referencePlaneMatrixInvers = value; }
        }
        /// <summary>
        /// Contains the List of types to do with.
        /// Typelist=null means all elements are OK!
        /// </summary>
        public ArrayList Typelist
        {
            // Compared by exact runtime type in IsElementTypOK.
            get { return this.typeList; }
            set { this.typeList = value; }
        }
        /// <summary>
        /// Contains the list of roof surfaces to snap in
        /// </summary>
        public List<CyRoofSurface> GlobalRoofSurfaces
        {
            // Replacing the list bypasses the level translation and tagging done by the buffer
            // methods, and leaves GlobalRoofSurfacesRep unchanged.
            get { return this.globalRoofSurfaces; }
            set { this.globalRoofSurfaces = value; }
        }
        /// <summary>
        /// Contains the list of roof surface representations
        /// </summary>
        public List<RepRoofSurface> GlobalRoofSurfacesRep
        {
            get { return this.globalRoofSurfacesRep; }
            set { this.globalRoofSurfacesRep = value; }
        }
        /// <summary>
        /// Liefert die Dachfläche unter dem Cursor
        /// </summary>
        public CyRoofSurface CurrRoofSurface
        {
            // Updated by UpdateTargetPointOnRefPlane, SetCurrentRoofSurfaceUnderCursor and related
            // paths. It can be null, or stale when no update path ran.
            get { return this.currentRoofSurface; }
        }
        /// <summary>
        /// Farbe der Vorschau-/Snapping-Linie
        /// </summary>
        public Color CursorLineColor
        {
            get
            {
                return cursorLineColor;
            }
            set
            {
                cursorLineColor = value;
            }
        }
        /// <summary>
        /// Breite der Vorschau-/Snapping-Linie
        /// </summary>
        public int CursorLineWidth
        {
            get
            {
                return cursorLineWidth;
            }
            set
            {
                cursorLineWidth = value;
            }
        }

        /// <summary>
        /// Handlers receive the tool's live lists, so rays they add are used for snapping.
        /// </summary>
        public delegate void OnAddElementEdgesEventHandler(Document doc, List<RayXYZ> elementEdgeList);
        public delegate void OnAddGuidesEventHandler(Document doc, List<RayXYZ> guideList);
    }
}
