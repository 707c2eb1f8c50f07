/*
 * Lengthens or shortens an existing wall by moving one end of its centre line. Control runs in two
 * phases: while wall is null the ChooseWallTool base picks a wall, and TransferPoint makes the end
 * nearer the click the moving end, rejecting ends with a fixed intersection. Afterwards the
 * ExtendWallCursor previews the new end, which SetStatusbarText projects onto the centre line, and
 * a second click or Finish calls DoExtendWall. DoExtendWall reshapes the wall through the document
 * and resets all phase state so the next wall can be chosen. Walls recorded as intersecting at the
 * moving end are highlighted meanwhile, and snapping is restricted to the extension direction.
 */
using System;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class ExtendWallTool : ChooseWallTool, ISnapableTool
    {
        /// <summary>
        /// Null while choosing; holds the chosen wall until DoExtendWall clears it.
        /// </summary>
        protected BaseWall wall;
        /// <summary>
        /// The end of the centre line that stays in place, opposite the end being moved.
        /// </summary>
        protected Vector3 wallStartPoint;
        protected Vector2 wallDirection;
        /// <summary>
        /// True when the end at CenterLine.p1 is the one being moved.
        /// </summary>
        protected bool startAtP1;
        /// <summary>
        /// Pending new end point; DoExtendWall does nothing while it is null.
        /// </summary>
        private Vector3 wallPoint2;
        /// <summary>
        /// The chosen wall plus the walls SetIntersection collects at the moving end;
        /// HighlightWalls toggles the top-view edges of exactly these.
        /// </summary>
        protected BaseObjectCollList allWalls = new BaseObjectCollList();
        private readonly bool hasToolControlHint;

        public ExtendWallTool(Document doc, BFoil foil, string undoText, bool showOptionsControl)
            : base(doc, foil, undoText, ChooseType.AllTypes)
        {
            exclusivityMode = ExclusiveMode.Single;
            hasToolControlHint = showOptionsControl;
            // A choose-object constraint on top of the stack is replaced, so the extend-wall
            // constraint governs point input.
            if(ToolConstraintStack.Peek() is ToolConstraintChooseObject)
                ToolConstraintStack.Pop();
            ToolConstraintStack.Push(new ToolConstraintExtendWall());
            wall = null;
            wallStartPoint = null;
            wallDirection = null;
        }
        
        public override Result Finish(bool aborted)
        {
            Result result = base.Finish(aborted);
            // A pending extension is applied only when the base completes without abort.
            if (!aborted && ToolStack.Kind(result) == ToolStack.Kind(Result.Complete))
                DoExtendWall();
            return result;
        }

        public override void OnActivate()
        {
            base.OnActivate();
            HighlightWalls(true);
        }

        public override void OnDeactivate(Result result)
        {
            base.OnDeactivate(result);

            UpdateAllViews(ViewUpdateReason.ShowingToolCursor);
            HighlightWalls(false);
        }

        public override Result OnMouseMove(object sender, MouseEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnMouseMove(sender, e, viewMap);

            if (CurrentWall == null)
                return result;
            ToolExtendWallControl control = null;
            // Do we have a tooloptions control?
            if (optionsControl != null && optionsControl is ToolExtendWallControl)
                control = (ToolExtendWallControl)optionsControl;
            
            if (control != null)
            {
                // The option control shows the distance from p1 to the pointer's projection on the
                // centre line.
                Vector3 proj = CurrentWall.CenterLine.PerpendicularPoint(currentPoint);
                control.CurrentLength = CurrentWall.CenterLine.p1.GetDistanceTo(proj);
            }
            double startDist1 = CurrentWall.CenterLine.p1.GetDistanceTo(currentPoint);
            double startDist2 = CurrentWall.CenterLine.p2.GetDistanceTo(currentPoint);
            Vector2 newDir;

            // The nearer end becomes the moving end, and ties go to p2. For example, with a centre
            // line from p1 (0,0) to p2 (4,0) and the pointer at (1,0.5), the distances are about
            // 1.12 and 3.04, so startAtP1 is true and the direction is the wall's reversed.
            if (startDist1 < startDist2)
            {
                newDir = new Vector2(CurrentWall.Direction.Inverted());
                startAtP1 = true;
            }
            else
            {
                newDir = new Vector2(CurrentWall.Direction);
                startAtP1 = false;
            }
            // Views are redrawn only when the extension direction actually changes.
            if (wallDirection == null || !wallDirection.NearEqual(newDir))
            {
                wallDirection = newDir;
                UpdateAllViews(ViewUpdateReason.ShowingToolBaseScreenLinesDirect);
            }

            return Result.InProgress;
        }

        public override void SetStatusbarText()
        {
            if (wall == null)
                base.SetStatusbarText();
            else
            {
                if (cursor == null)
                    return;
                ExtendWallCursor c = Cursor as ExtendWallCursor;
                if (c == null)
                    return;
                // Besides setting the text, this feeds the cursor: its first point is the fixed
                // end and its second is the pointer projected onto the centre line, so the preview
                // stays on the wall's axis.
                c.CurrentWallPoint1.CopyValuesFrom(wallStartPoint);
                c.CurrentWallPoint2.CopyValuesFrom(wall.CenterLine.PerpendicularPoint(currentPoint));
                double dist = c.CurrentWallPoint1.GetDistanceTo(c.CurrentWallPoint2);
                // The length shown is the distance between those two points, rounded to two
                // decimals.
                Torvolio.CyCore.Application.StatusbarText = $"{ResourceHelper.GetString("strStatusExtendWall")}; {Torvolio.CyCore.ResourceHelper.GetString("strStatusToolLength")}: {Util.Round(dist, 2),6:F2})";
            }
        }

        protected override Result TransferPoint(Vector3 point)
        {
            ExtendWallCursor c = cursor as ExtendWallCursor;
            if (wall == null)
            {
                // Only a finished choice moves the tool into the second phase; anything else keeps
                // it choosing.
                if (ToolStack.Kind(base.TransferPoint(point)) == ToolStack.Kind(Result.CHOOSE_FINISH))
                {
                    if (CurrentWall == null)
                        return Result.InProgress;

                    wall = CurrentWall;

                    double dist1 = wall.CenterLine.p1.GetDistanceTo(point),
                        dist2 = wall.CenterLine.p2.GetDistanceTo(point);

                    // The projection of the click onto the centre line becomes the initial new
                    // end.
                    Vector3 perpPoint = wall.CenterLine.PerpendicularPoint(point);

                    // The moving end is picked as in OnMouseMove. An end with a fixed intersection
                    // cannot be moved, so the choice is dropped. When p1 moves, p2 becomes the
                    // fixed start, and vice versa.
                    if (dist1 < dist2)
                    {
                        if (wall.HasFixedIntersection(true))
                        {
                            wall = null;
                            return Result.InProgress;
                        }

                        startAtP1 = true;

                        wallStartPoint = new Vector3(wall.CenterLine.p2);
                        wallPoint2 = perpPoint;
                        wallDirection = new Vector2(wall.Direction.Inverted());
                    }
                    else
                    {
                        if (wall.HasFixedIntersection(false))
                        {
                            wall = null;
                            return Result.InProgress;
                        }
                        startAtP1 = false;
                        wallStartPoint = new Vector3(wall.CenterLine.p1);
                        wallPoint2 = perpPoint;
                        wallDirection = new Vector2(wall.Direction);
                    }

                    if (hasToolControlHint)
                    {
                        ToolExtendWallControl control = new ToolExtendWallControl(this);
                        control.CurrentLength = wallStartPoint.GetDistanceTo(wallPoint2);
                        optionsControl = control;
                    }
                    // SetIntersection must run before HighlightWalls so the walls collected at the
                    // moving end are the ones highlighted; UpdateCursor then switches to the
                    // ExtendWallCursor seeded below.
                    SetIntersection(startAtP1);
                    HighlightWalls(true);
                    UpdateCursor();

                    if (c != null)
                    {
                        c.CurrentWallPoint1.CopyValuesFrom(wallStartPoint);
                        c.CurrentWallPoint2.CopyValuesFrom(point);
                    }
                }
                // From here on, snapping aims at the start and end points of objects.
                adjustAtObjectFlags = SnapOnObjectFlags.StartPoint | SnapOnObjectFlags.EndPoint;
                return Result.InProgress;
            }
            // Im Nachhinein neuer Endpunkt für die Wand
            if (document.DocUndoManager.CurrentEntry != null)	// to terminate the command
                return Result.Complete;

            // A click whose projected end coincides with the fixed start point is ignored.
            if (c != null && c.CurrentWallPoint1.NearEqual(c.CurrentWallPoint2))
                return Result.InProgress;

            // Without an ExtendWallCursor the pending point is null and DoExtendWall returns
            // without change.
            wallPoint2 = c != null ? c.CurrentWallPoint2 : null;
            DoExtendWall();
            return Result.InProgress;
        }

        protected override void CreateCursorLines3D(IViewMapGeo viewMap)
        {
            base.CreateCursorLines3D(viewMap);

            FormCursor = System.Windows.Forms.Cursors.Default;

            if (CurrentWall == null)
            {
                Cursor.Lines3DClear();
                return;
            }
            // An end with a fixed intersection gets no arrowhead and the forbidding mouse cursor
            // instead.
            bool validPosition = true;
            Vector2 p1, p2, p3;
            if (startAtP1)
            {
                if (CurrentWall.HasFixedIntersection(true))
                    validPosition = false;
                // Top-view edges 3 and 0 serve as the corners at the p1 end, and edges 1 and 2 at
                // the p2 end.
                p1 = new Vector2(CurrentWall.TopViewEdges[3]);
                p2 = new Vector2(CurrentWall.TopViewEdges[0]);
                p3 = new Vector2(CurrentWall.CenterLine.p1);
                if (wallDirection == null)
                    wallDirection = new Vector2(CurrentWall.Direction.Inverted());
            }
            else
            {
                if (CurrentWall.HasFixedIntersection(false))
                    validPosition = false;
                p1 = new Vector2(CurrentWall.TopViewEdges[1]);
                p2 = new Vector2(CurrentWall.TopViewEdges[2]);
                p3 = new Vector2(CurrentWall.CenterLine.p2);
                if (wallDirection == null)
                    wallDirection = new Vector2(CurrentWall.Direction);
            }
            // The corners move half a thickness and the centre point one and a half thicknesses
            // along the extension direction, forming an arrowhead past the end: for thickness 0.2
            // the corners shift 0.1 and the tip 0.3.
            p1.AddToPoint(CurrentWall.Thickness * 0.5, wallDirection);
            p2.AddToPoint(CurrentWall.Thickness * 0.5, wallDirection);
            p3.AddToPoint(CurrentWall.Thickness * 1.5, wallDirection);

            // Eckpfeiler-Linie
            if (validPosition)
            {
                Line3 line = new Line3(new Vector3(p1, CurrentWall.LowerLevel), new Vector3(p3, 
                    CurrentWall.LowerLevel));
                Cursor.Lines3DAddLine(line);
                line = new Line3(new Vector3(p2, CurrentWall.LowerLevel), new Vector3(p3, CurrentWall.LowerLevel));
                Cursor.Lines3DAddLine(line);
            }
            else FormCursor = System.Windows.Forms.Cursors.No;
        }

        protected override void OnCurrentObjectChanged()
        {
            base.OnCurrentObjectChanged();
            if (CurrentWall != null)
            {
                double startDist1 = CurrentWall.CenterLine.p1.GetDistanceTo(currentPoint);
                double startDist2 = CurrentWall.CenterLine.p2.GetDistanceTo(currentPoint);
                Vector2 newDir;
                if (startDist1 < startDist2)
                {
                    newDir = new Vector2(CurrentWall.Direction.Inverted());
                    startAtP1 = true;
                }
                else
                {
                    newDir = new Vector2(CurrentWall.Direction);
                    startAtP1 = false;
                }
                // The same nearest-end choice as in OnMouseMove, but here views are redrawn on
                // every change of hovered object, including to none.
                if (wallDirection == null || !wallDirection.NearEqual(newDir))
                    wallDirection = newDir;
            }
            UpdateAllViews(ViewUpdateReason.ShowingToolBaseScreenLinesDirect);
        }

        private void DoExtendWall()
        {
            if (wallPoint2 == null)
                return;

            // External view managers are disabled while the wall is reshaped and are re-enabled
            // afterwards only if this call disabled them.
            bool restore = document.DisableAllViewMans(ViewManEnableToggleFlags.External);

            try
            {
                // endline keeps the old centre line and line becomes the new one; both go into the
                // reshape event data.
                Line3 endline = new Line3(wall.CenterLine);
                Line3 line = new Line3(endline);

                // When the extension runs along the wall's own Direction, p2 moves; otherwise p1
                // does. Take p1 (0,0), p2 (4,0) with Direction pointing toward p2: extending from
                // start (0,0) to (6,0) gives (0,0)-(6,0), while extending from start (4,0) to
                // (-2,0) gives (-2,0)-(4,0).
                if (ExtendDirection.NearEqual(wall.Direction))
                {
                    line.p1 = new Vector3(wallStartPoint);
                    line.p2 = new Vector3(wallPoint2);
                }
                else
                {
                    line.p2 = new Vector3(wallStartPoint);
                    line.p1 = new Vector3(wallPoint2);
                }
                BaseObjectEventDataReshaped eventData = new BaseObjectEventDataReshaped(endline, line);
                document.ReshapeObject(wall, eventData, true);

                wall.TransparentVisualization = false;
            }
            finally
            {
                // Whether or not the reshape throws, the tool returns to the choosing phase with
                // its state and highlighting cleared.
                if (restore)
                    document.EnableAllViewMans(true);
                wall = null;
                wallStartPoint = null;
                wallPoint2 = null;
                adjustAtObjectFlags = 0;
                wallDirection = null;
                HighlightWalls(false);
                UpdateCursor();
            }
        }

        private void SetIntersection(bool startP1)
        {
            allWalls.Clear();
            // allWalls is cleared first, so a null wall leaves nothing to highlight.
            if (wall == null) return;

            allWalls.Add(wall);
            
            foreach (IntersectionWall interWall in wall.intersectedWalls)
            {
                BaseWall foundWall = document.FindBaseObjectByGuid(interWall.WallGuid) as BaseWall;
                // Walls not found by GUID and intersections located inside the wall are skipped;
                // of the rest, only those at the moving end are kept.
                if(foundWall != null && interWall.Location != IntersectionLocation.Inside)
                {
                    if (startP1 && interWall.Location == IntersectionLocation.PointP1)
                        allWalls.Add(foundWall);
                    if (!startP1 && interWall.Location == IntersectionLocation.PointP2)
                        allWalls.Add(foundWall);
                }
            }
        }

        private void HighlightWalls(bool state)
        {
            bool restore = document.DisableAllViewMans(ViewManEnableToggleFlags.External);
            try
            {
                foreach (BaseWall baseWall in allWalls)
                {
                    // Each wall is removed and reinserted around the flag change so its view
                    // representation is rebuilt; errors are logged, not rethrown.
                    document.ViewManRemove(baseWall, false);
                    baseWall.ShowTopViewEdges = state;
                    document.ViewManInsert(baseWall, false);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                if (restore)
                    document.EnableAllViewMans(true);
            }
        }

        private void UpdateCursor()
        {
            UpdateAllViews(ViewUpdateReason.ShowingToolCursor);
            if (wall == null)
            {
                // The choose-object cursor is used while no wall is chosen.
                cursor = new CursorChooseObject(this);
                return;
            }
            cursor = new ExtendWallCursor(this);
        }

        public BaseWall Wall
        {
            get { return wall; }
        }

        public Vector3 WallStartPoint
        {
            get { return wallStartPoint; }
        }

        public Vector2 WallDirection
        {
            get { return wallDirection; }
        }
        public Vector3 ExtendDirection
        {
            get
            {
                // Unit vector from the fixed start to the pending end; both points must be set.
                Vector3 direction = wallPoint2 - wallStartPoint;
                direction.Normalize();
                return direction;
            }
        }

        public Vector3 WallPoint2
        {
            get { return wallPoint2; }
            // Setting this changes the end point that the next DoExtendWall uses.
            set { wallPoint2 = value; }
        }

        public ISnapable SnapSource
        {
            get { return wall; }
        }

        /// <summary>
        /// Through this and SnapSnapOptions, snapping is restricted to the extension direction.
        /// </summary>
        public Vector3 RestrictedDir
        {
            get { return ExtendDirection; }
        }

        public ToolSnapOptions SnapSnapOptions
        {
            get { return ToolSnapOptions.RestrictedDirections; }
        }
    }
}
