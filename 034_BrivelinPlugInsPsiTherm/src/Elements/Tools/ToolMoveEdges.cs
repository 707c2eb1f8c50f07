/*
 * Moves edges of super elements and boundary vertices by a translation perpendicular to a picked
 * line. The first two points define that line. FetchHitObjects gathers, per resizable object of
 * the accepted types in the view's foil, one overlapping edge or one vertex on the line, and these
 * are highlighted. Mouse moves then update m_translation through UpdateTranslation. The third
 * point, or Finish when the base finish reports an error, runs DoTransform. DoTransform resizes
 * all hit objects in one ResizeObjects call and then clears the hit list, the points and the
 * highlighting.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyCore.UndoRedo;
using Brivelin.PlugIns.PsiTherm.Forms;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;
using System.Timers;
using Brivelin.PlugIns.PsiTherm.Items;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
    public class ToolMoveEdges : ToolNPoints
    {
        public enum ePsiDetailHandleType { all, boundaryAndUValues };
        public enum ePsiDetailExtendType { rectFree, pointsInSlope, pointFree };

        readonly bool showOptionsControl;
        double folderHeight;
        /// <summary>
        /// Distance tolerance for matching line endpoints and for the overlap test.
        /// </summary>
        const double Epsilon = 1e-3;

        const double FEpsilon = 1e-4;// factor for epsilon (small length)

        /// <summary>
        /// One entry per hit object. FetchHitObjects fills it, and it is emptied by DoTransform and
        /// by a new fetch.
        /// </summary>
        List<HittedEdge> m_hittedEdges = new List<HittedEdge>();

        /// <summary>
        /// Holds the two picked points that form the selection line. It is not a closed rectangle.
        /// </summary>
        Poly3 m_chooseRect = new Poly3();
        Vector3 m_translation = new Vector3();

        /// <summary>
        /// An object is considered only if its exact runtime type is in this list: polygon and
        /// rectangle super elements and boundary elements.
        /// </summary>
        TypeList snapTypes = new TypeList();//snapping for u-value lines, rect, bounday

        /// <summary>
        /// When ind1 equals ind2, the hit is a single vertex of a boundary. Otherwise it is the
        /// edge from vertex ind1 to vertex ind2 of the object's resize polygon.
        /// </summary>
        public class HittedEdge
        {
            private int m_ind1;
            private int m_ind2;
            private BaseObject m_obj;

            public HittedEdge() { }

            public int ind1 { get { return m_ind1; } set { m_ind1 = value; } }
            public int ind2 { get { return m_ind2; } set { m_ind2 = value; } }
            public BaseObject Obj { get { return m_obj; } set { m_obj = value; } }
        }

        private class ToggleState
        {
            public bool Enabled;
            public bool Changed;

            public ToggleState(bool enabled)
            {
                this.Enabled = enabled;
            }
        }

        public ToolMoveEdges(IViewMap viewMap, Document doc, BFoil foil,
            string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode, bool showOptionsControl)
            : base(doc, foil, undoText, cursor, exclusiveMode, 3)
        {
            // All other tools are disabled, and dynamic reference-line snapping stays off until a
            // selection line with hits exists.
            this.exclusivityMode = Tool.ExclusiveMode.disableAll;
            SnapDynamicReferenceLines = false;
            snapTypes.Add(typeof(SuperElementPoly));
            snapTypes.Add(typeof(SuperElementRect));
            snapTypes.Add(typeof(BoundaryElement));

            this.showOptionsControl = showOptionsControl;
            this.startViewMap = viewMap;

            // Dragging of selected objects is turned off while this tool runs; OnDeactivate turns
            // it back on.
            document.SelectedObjectsWithDragging = false;
        }

        public override void SetStatusbarText()
        {
            // The prompt text depends on how many points have been taken; the coordinates are
            // rounded to two decimals. From three points on, the status bar is not updated here.
            if (Count == 0)
            {
                Torvolio.CyCore.Application.StatusbarText = string.Format(A.ZT.L(60465),
                    ResourceHelper.GetString(A.ZT.L(25628)),
                    Torvolio.CyMath.Util.Round(CurrentPoint.x, 2),
                    Torvolio.CyMath.Util.Round(CurrentPoint.y, 2),
                    Torvolio.CyMath.Util.Round(CurrentPoint.z, 2));
            }
            else if (Count == 1)
            {
                Torvolio.CyCore.Application.StatusbarText = string.Format(A.ZT.L(60465),
                    ResourceHelper.GetString(A.ZT.L(25663)), // Start point = 
                    Torvolio.CyMath.Util.Round(CurrentPoint.x, 2),
                    Torvolio.CyMath.Util.Round(CurrentPoint.y, 2),
                    Torvolio.CyMath.Util.Round(CurrentPoint.z, 2));
            }
            else if (Count == 2)
            {
                Torvolio.CyCore.Application.StatusbarText = string.Format(A.ZT.L(60465),
                    ResourceHelper.GetString(A.ZT.L(25698)), // End point = 
                    Torvolio.CyMath.Util.Round(CurrentPoint.x, 2),
                    Torvolio.CyMath.Util.Round(CurrentPoint.y, 2),
                    Torvolio.CyMath.Util.Round(CurrentPoint.z, 2));
            }
        }

        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            base.ModifyCursorOnReplace(viewMap);
        }

        /// <summary>
        /// Clears the selection line and calls SelectObjects with null on the start view's
        /// document. Failures are logged and swallowed.
        /// </summary>
        private void Reset()
        {
            try
            {
                m_chooseRect.Points.Clear();
                this.startViewMap.View.Document.SelectObjects(null, true);
            }
            catch (Exception e) { Logging.Log(this, A.ZT.L(60548), e); }
        }

        protected override Tool.Result TransferPoint(Vector3 point)
        {
            // Outside a graphics view, the point is not passed to the base tool and nothing is
            // recorded.
            if (!(this.startViewMap.ViewMan is ViewManGraphics))
                return Tool.Result.redrawAllViews;
            Tool.Result result = base.TransferPoint(point);
            try
            {
                SnapDynamicReferenceLines = false;
                int c = Count;
                // Count is checked after the base call has handled the point. At two points the
                // line is complete: if it hits nothing, the result is error and the tool resets;
                // otherwise the hits are highlighted.
                if (Count == 2)
                {
                    m_chooseRect.Points.Clear();
                    m_chooseRect.Points.AddRange(this.Points);
                    result = Result.redrawAllViews;
                    FetchHitObjects();
                    if (m_hittedEdges.Count == 0)
                    {
                        result = Result.error;
                        Reset();
                    }
                    else
                    {
                        ChangeSelectionOfHitObjects(true);
                        UpdateCursor();
                        // Starts the translation at zero offset; UpdateTranslation replaces
                        // it on the next mouse move.
                        m_translation.CopyValuesFrom(new Vector3());
                    }

                    SnapDynamicReferenceLines = true;
                }

                // The third point applies the translation collected during mouse moves.
                if (Count == 3)
                {
                    DoTransform();
                    result = Result.redrawAllViews;
                    Reset();// Remove highlighting for selected stuff
                }
            }
            catch (Torvolio.PrilaZo.BaseException) { }
            catch (Exception e) { Logging.Log(this, A.ZT.L(60438), e); }

            return result;
        }

        /// <summary>
        /// Until a second point exists there is no line to measure from, so only the base handling
        /// runs.
        /// </summary>
        public override Tool.Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            Tool.Result result = base.OnMouseMove(sender, e, viewMap);
            if (Count <= 1 || Points[1] == null)
                return result;

            UpdateTranslation(CurrentPoint);
            if (optionsControl != null)
            {
                ExtendPsiDetailOptionsControl ePDOC = optionsControl as ExtendPsiDetailOptionsControl;

                if (ePDOC != null)
                {
                    // DZ always receives 0, because UpdateTranslation forces the z component to
                    // zero.
                    ePDOC.CurrentDX = m_translation.x;
                    ePDOC.CurrentDY = m_translation.y;
                    ePDOC.CurrentDZ = m_translation.z;
                }
            }
            return result;
        }

        public override void OnDeactivate()
        {
            // Restores dragging and removes the highlight from any hits still pending, for example
            // when the tool is left after two points.
            document.SelectedObjectsWithDragging = true;
            ChangeSelectionOfHitObjects(false);
            base.OnDeactivate();
        }

        public override Result Finish(bool aborted)
        {

            Tool.Result result = base.Finish(aborted);
            // When the base finish reports an error and the tool was not aborted, the pending
            // translation is still applied.
            if (!aborted)
            {
                if (result == Result.error)
                    DoTransform();
            }

            return result;
        }

        /// <summary>
        /// Builds origRect from the object's resize polygon and transRect from origRect, then moves
        /// only the hit vertices of transRect. For an edge hit with ind1 = 1, ind2 = 2 and a
        /// translation of (0.5, 0, 0), points 1 and 2 shift by 0.5 in x. Any exception returns
        /// false, and DoTransform then skips that object.
        /// </summary>
        internal bool TryTransform(HittedEdge hEdge, ref Poly3 origRect, ref Poly3 transRect)
        {
            try
            {
                IResizableObject resizObj = hEdge.Obj as IResizableObject;
                if (resizObj == null)
                    return false;

                IGeo3D iRect = resizObj.ResizeData;
                if (iRect == null)
                    return false;

                if (!(iRect is Poly3))
                    return false;

                origRect = new Poly3(iRect as Poly3);
                transRect = new Poly3(origRect);

                if (hEdge.ind1 != hEdge.ind2)//side
                {
                    transRect.Points[hEdge.ind1].Translate(m_translation);
                    transRect.Points[hEdge.ind2].Translate(m_translation);
                }
                else
                {
                    transRect.Points[hEdge.ind1].Translate(m_translation);
                }

                return true;
            }
            catch (Exception) { return false; }
        }

        private void DoTransform()
        {
            // Resizing happens only when no undo entry is open. Otherwise the state below is
            // cleared without changing any object.
            if (document.DocUndoManager.CurrentEntry == null)
            {
                bool b = document.DisableAllViewMans(ViewManEnableToggleFlags.all);
                try
                {

                    // resizedObjects and resize are parallel lists: the object at each index pairs
                    // with the before and after polygons at the same index.
                    BaseObjectCollList resizedObjects = new BaseObjectCollList();
                    List<BaseObjectEventDataResized> resize = new List<BaseObjectEventDataResized>(); ;

                    foreach (HittedEdge hEdge in m_hittedEdges)
                    {
                        Poly3 origRect = null;
                        Poly3 transRect = null;

                        if (!TryTransform(hEdge, ref origRect, ref transRect))
                            continue;

                        int ind = resizedObjects.Add(hEdge.Obj);
                        resize.Add(new BaseObjectEventDataResized(origRect, transRect));
                    }

                    // All objects are resized in one call rather than one call per object.
                    document.ResizeObjects(resizedObjects, resize, true);
                }
                finally
                {
                    ChangeSelectionOfHitObjects(false);
                    m_hittedEdges.Clear();

                    this.Points.Clear();
                    this.Count = 0;
                    // Points is empty at this point, so UpdateCursor returns without replacing the
                    // cursor.
                    this.UpdateCursor();

                    if (b)
                        document.EnableAllViewMans(true);
                }
            }
            else
            {
                ChangeSelectionOfHitObjects(false);
                m_hittedEdges.Clear();

                this.Points.Clear();
                this.Count = 0;
                this.UpdateCursor();

            }
        }

        /// <summary>
        /// Needs both line points. Only x and y are compared, so z is ignored. At most one hit is
        /// recorded per object, because each loop stops at its first match.
        /// </summary>
        private void FetchHitObjects()
        {
            if (m_chooseRect == null || m_chooseRect.PointCount <= 1)
                return;

            m_hittedEdges.Clear();

            Vector2 p11 = new Vector2(m_chooseRect.Points[0]);
            Vector2 p12 = new Vector2(m_chooseRect.Points[1]);

            IIBaseObjectEnumerator enumer;

            // The start view's foil is cast to BGroup to enumerate its objects.
            enumer = ((BGroup)startViewMap.ViewFoil).BaseObjectList.GetEnumerator();
            try
            {
                while (enumer.MoveNext())
                {
                    BaseObject obj = (BaseObject)enumer.Current;
                    if (!snapTypes.Contains(obj.GetType()))
                        continue;

                    IResizableObject resizObj = obj as IResizableObject;
                    if (resizObj == null)
                        continue;

                    if (!resizObj.CanDoModification(ResizeModifications.lengthmove))
                        continue;

                    IGeo3D iRect = resizObj.ResizeData;
                    if (iRect == null)
                        continue;

                    Poly3 rect = iRect as Poly3;
                    if (rect == null)
                        continue;

                    if (obj is BoundaryElement)
                    {
                        // For a boundary, the first vertex that lies on the line within 1e-5
                        // becomes a vertex hit.
                        for (int c = rect.Points.Count, i = 0; i < c; i++)
                        {
                            if (Vector2.IsPointOnLine(new Vector2(rect.Points[i]), p11, p12, 1e-5))
                            {
                                HittedEdge hEdge = new HittedEdge();
                                hEdge.ind1 = i;
                                hEdge.ind2 = i;
                                hEdge.Obj = obj;
                                m_hittedEdges.Add(hEdge);
                                break;
                            }
                        }
                    }
                    else
                    {
                        //fetch edges
                        for (int c = rect.Points.Count, i = 0; i < c; i++)
                        {
                            // Wraps to close the polygon. In a four-point polygon, i = 3 gives k =
                            // 0, so the last-to-first edge is tested as well.
                            int k = (i + 1) % c;

                            Vector2 p21 = new Vector2(rect.Points[i]);
                            Vector2 p22 = new Vector2(rect.Points[k]);

                            if (OverlapingTwoLines(p11, p12, p21, p22))
                            {
                                HittedEdge hEdge = new HittedEdge();
                                hEdge.ind1 = i;
                                hEdge.ind2 = k;
                                hEdge.Obj = obj;
                                m_hittedEdges.Add(hEdge);
                                break;
                            }
                        }
                    }
                }
            }
            finally 
            { 
                // The enumerator is disposed in the finally block when it implements IDisposable,
                // including when the loop throws.
                IDisposable goo = enumer as IDisposable; 
                if (goo != null ) goo.Dispose(); 
            }
        }

        private bool OverlapingTwoLines(Vector2 L1, Vector2 L2, Vector2 L3, Vector2 L4)
        {
            // Edges whose endpoints match the line's endpoints in either direction, within
            // Epsilon, count as overlapping without further checks.
            if (Vector2.NearEqual(L1, L3, Epsilon))
            {
                if (Vector2.NearEqual(L2, L4, Epsilon))
                    return true;
            }
            if (Vector2.NearEqual(L1, L4, Epsilon))
            {
                if (Vector2.NearEqual(L2, L3, Epsilon))
                    return true;
            }

            // The length tolerance scales with the edge. A 2.0-long edge gives 2.0 × 1e-4, which
            // is passed as -0.0002.
            double length = L3.GetDistanceTo(L4) * FEpsilon;

            return Vector2.OverlapingTwoLines(L1, L2, L3, L4, Epsilon, -length);
        }

        /// <summary>
        /// Change obj isSelected property and replace id in objs viewman
        /// </summary>
        private void ChangeSelectionOfHitObjects(bool val)
        {
            // View managers are disabled for the whole batch. Each object is removed from and
            // reinserted into them around the IsSelected change, and they are re-enabled only if
            // this call disabled them.
            bool b = document.DisableAllViewMans(ViewManEnableToggleFlags.all);
            try
            {
                foreach (HittedEdge rarr in m_hittedEdges)
                {
                    document.ViewManRemove(rarr.Obj, false);
                    rarr.Obj.IsSelected = val;
                    document.ViewManInsert(rarr.Obj, false);
                }
            }
            finally { if (b) document.EnableAllViewMans(true); }
        }

        private void UpdateCursor()
        {
            // Nothing is drawn until a second point exists and at least one hit was found.
            if (Points.Count <= 1 || m_hittedEdges == null || m_hittedEdges.Count <= 0)
                return;

            this.UpdateAllViews(ViewUpdateReason.cursorMove);

            // The cursor is replaced by a new ExtendPsiDetailCursor anchored at the second point,
            // between a cursor-move update and a cursor-replace update.
            ExtendPsiDetailCursor diagCursor = new ExtendPsiDetailCursor(this, Points[1], folderHeight);
            cursor = diagCursor;

            this.UpdateAllViews(ViewUpdateReason.cursorReplace);
        }

        public void UpdateTranslation(Vector3 curPoint)
        {
            try
            {
                if (m_chooseRect == null || Points == null || Points.Count <= 1 || Points[1] == null)
                    return;

                // The translation is the cursor's projection onto the line through Points[1]
                // perpendicular to the picked line. With Points (0,0) and (0,5), dir is (0,1) and
                // perp is (-1,0). A cursor at (3,7) projects to (3,5), so the translation is
                // (3,0,0) plus the toggle offset.
                Vector3 dir = Vector3.Normalize(Points[1] - Points[0]);
                Vector3 perp = new Vector3(-dir.y, dir.x, 0);

                Line3 l = new Line3(Points[1], Points[1] + perp);

                Vector3 ptSnap = Line3.PerpendicularPoint(l.p1, l.p2, curPoint);
                if (ptSnap != null)
                {
                    // CopyValuesFrom updates the existing instance, so a reference obtained from
                    // Translation keeps seeing the current values.
                    m_translation.CopyValuesFrom((ptSnap - Points[1]) + ToggleOffset);

                    m_translation.z = 0.0;
                }
                else
                {
                    // Without a projection, the raw offset from Points[1] is used, still with z
                    // set to zero. Any exception is swallowed and leaves the previous translation
                    // in place.
                    m_translation.CopyValuesFrom((curPoint - Points[1]) + ToggleOffset);
                    m_translation.z = 0.0;
                }
            }
            catch { }// no restriction ...
        }

        /// <summary>
        /// These properties return the tool's own list, polygon and vector, not snapshots.
        /// </summary>
        public List<HittedEdge> HittedObjects { get { return m_hittedEdges; } }
        public Poly3 ChooseRect { get { return m_chooseRect; } }
        public Vector3 Translation { get { return m_translation; } }
    }
}
