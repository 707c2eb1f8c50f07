/*
 * Implements an interactive two-step trim for walls: the first click picks the wall to trim, then
 * the wall under the cursor becomes the trimming wall, and a second click moves the nearer end of
 * the first wall's centre line onto the intersection of the two centre lines. State lives in the
 * protected fields. TransferPoint sets wallToTrim, OnCurrentObjectChanged makes trimmingWall
 * follow the hovered wall, and CreateCursorLines3D reads both to draw outlines, a preview of the
 * trimmed wall, or a No cursor. After a trim that finds an intersection, the fields are reset and
 * UpdateCursor swaps the cursor, so the tool starts over at the first step.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using System;
using System.Windows.Forms;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    /// <summary>
    /// Built on ChooseWallTool in its Wall mode, reusing its hover tracking through CurrentWall and
    /// its first-pick logic; this class adds the second pick and the geometry.
    /// </summary>
    public class TrimWallTool : ChooseWallTool
    {
        /// <summary>
        /// Wall picked in step one; null means the tool is still in its first step, and non-null
        /// switches TransferPoint and the cursor drawing to step two.
        /// </summary>
        protected BaseWall wallToTrim;
        /// <summary>
        /// Wall hovered during step two, copied from CurrentWall when the hovered object changes;
        /// cleared when the hover leaves, when a fixed intersection refuses a click, or when the
        /// walls are parallel.
        /// </summary>
        protected BaseWall trimmingWall;
        /// <summary>
        /// Preview end points of the trimmed centre line, set in CreateCursorLines3D: the start is
        /// an endpoint of wallToTrim, the end is the intersection at the wall's LowerLevel. Cleared
        /// when the hover leaves or a trim finishes.
        /// </summary>
        protected Vector3 wallStartPoint;
        protected Vector3 wallEndPoint;
        /// <summary>
        /// Two-dimensional copy of the picked wall's Direction taken when wallToTrim is chosen,
        /// reset with the other state.
        /// </summary>
        protected Vector2 wallDirection;

        /// <summary>
        /// The getters return the fields directly, without copying.
        /// </summary>
        public BaseWall WallToTrim
        {
            get
            {
                return wallToTrim;
            }
        }
        public BaseWall TrimmingWall
        {
            get
            {
                return trimmingWall;
            }
        }
        public Vector3 WallStartPoint
        {
            get
            {
                return wallStartPoint;
            }
        }
        public Vector3 WallEndPoint
        {
            get
            {
                return wallEndPoint;
            }
        }
        public Vector2 WallDirection
        {
            get
            {
                return wallDirection;
            }
        }

        /// <summary>
        /// The base is created in Wall choose mode; the tool starts with a TrimWallCursor even
        /// before a wall is picked, and CreateCursorLines3D handles that state by outlining the
        /// hovered wall.
        /// </summary>
        public TrimWallTool(Document doc, BFoil foil, string undoText)
          : base(doc, foil, undoText, ChooseWallTool.ChooseType.Wall)
        {
            exclusivityMode = Tool.ExclusiveMode.ExclusivePrim;
            // Only the top entry of the constraint stack is inspected: a choose-object constraint
            // there is replaced, otherwise the trim-wall constraint is pushed above whatever is on
            // top.
            if((ToolConstraintStack.Peek() as ToolConstraintChooseObject) != null) ToolConstraintStack.Pop();
            ToolConstraintStack.Push(new ToolConstraintTrimWall());
            this.wallToTrim = null;
            this.trimmingWall = null;
            this.wallStartPoint = null;
            this.wallEndPoint = null;
            this.wallDirection = null;
            this.cursor = new TrimWallCursor(this);
        }

        /// <summary>
        /// Shows the first prompt until a wall is picked and the second while no trimming wall is
        /// set; once both are set neither branch runs, so the previous text stays.
        /// </summary>
        public override void SetStatusbarText()
        {
            if(wallToTrim == null)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strStatusTrimmingWall1");
            }
            if(wallToTrim != null && trimmingWall == null)
            {
                Torvolio.CyCore.Application.StatusbarText = ResourceHelper.GetString("strStatusTrimmingWall2");
            }
        }

        /// <summary>
        /// Runs after the base deactivation and a view refresh. A picked wall is removed from and
        /// re-inserted into the view manager around clearing TransparentVisualization, so the views
        /// rebuild it opaque even when the tool is left in step two.
        /// </summary>
        public override void OnDeactivate(Tool.Result result)
        {
            base.OnDeactivate(result);
            this.UpdateAllViews(ViewUpdateReason.NONE);
            if(this.wallToTrim != null)
            {
                document.ViewManRemove(this.wallToTrim, true);
                this.wallToTrim.TransparentVisualization = false;
                document.ViewManInsert(this.wallToTrim, true);
            }
        }

        /// <summary>
        /// In step one the base choose logic runs, and the wall is kept only when it reports
        /// CHOOSE_FINISH with a hovered wall; the result is always turned into CONTINUE so the tool
        /// stays active.
        /// </summary>
        protected override Tool.Result TransferPoint(Vector3 point)
        {
            if(wallToTrim == null)
            {
                Tool.Result result = base.TransferPoint(point);
                // Results are compared by kind through ToolStack.Kind rather than by exact value.
                if(ToolStack.Kind(result) == ToolStack.Kind(Tool.Result.CHOOSE_FINISH))
                {
                    if(CurrentWall != null)
                    {
                        wallToTrim = CurrentWall;
                        wallDirection = new Vector2(wallToTrim.Direction);
                        UpdateCursor();
                    }
                }
                return Tool.Result.CONTINUE;
            }
            // A pending undo entry at click time makes the tool abort before anything is changed.
            if(document.DocUndoManager.CurrentEntry != null) return Tool.Result.ABORT;
            // With wallToTrim set but no trimmingWall (nothing hovered, or cleared in the parallel
            // case), the click falls through and changes nothing.
            if(trimmingWall != null)
            {
                // Fixed intersections in both directions are checked on click. Finding one clears the
                // trimming wall, so the user must pick again, and the trim wall stays selected.
                if(wallToTrim.HasFixedIntersection(trimmingWall) || trimmingWall.HasFixedIntersection(wallToTrim))
                {
                    trimmingWall = null;
                    return Tool.Result.CONTINUE;
                }
                // The undo entry records wallToTrim before its centre line is edited, so undo can
                // restore the old endpoint; only this wall is recorded, as the trimming wall is
                // not modified.
                document.DocUndoManager.OpenEntry(UndoManager.UndoType.CHANGE, wallToTrim.GetTypeName(TypeNameCase.ALLWAYS_LOWER));
                document.DocUndoManager.AddElement(wallToTrim);
                document.DocUndoManager.CloseEntry();
                // The centre lines are intersected in 2D; z is ignored here and is kept on the
                // moved endpoint because only x and y are written below.
                Line2 line2 = new Line2(wallToTrim.CenterLine);
                Line2 line3 = new Line2(trimmingWall.CenterLine);
                Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines(line2, line3);
                if(intersection.Hit)
                {
                    // View managers stay disabled during the edit, and the finally block
                    // re-enables them only if the returned flag says this call disabled them.
                    bool viewManEnableToggle = document.DisableAllViewMans(ViewManEnableToggleFlags.ALL);
                    try
                    {
                        Vector2 checker = new Vector2(wallToTrim.CenterLine.p1);
                        Vector2 checker2 = new Vector2(wallToTrim.CenterLine.p2);
                        double distance = checker.GetDistanceTo(intersection.IntersectionPoint);
                        double distance1 = checker2.GetDistanceTo(intersection.IntersectionPoint);
                        // The endpoint nearer the intersection is moved onto it, which trims or
                        // extends the wall. Example: p1=(0,0), p2=(4,0), intersection (3,0) gives
                        // distances 3 and 1, so p2 moves and Length becomes 3; intersection (6,0)
                        // moves p2 outward and Length becomes 6. On a tie p1 moves.
                        if(distance1 < distance)
                        {
                            wallToTrim.CenterLine.p2.x = intersection.IntersectionPoint.x;
                            wallToTrim.CenterLine.p2.y = intersection.IntersectionPoint.y;
                        }
                        else
                        {
                            wallToTrim.CenterLine.p1.x = intersection.IntersectionPoint.x;
                            wallToTrim.CenterLine.p1.y = intersection.IntersectionPoint.y;
                        }
                        // Length is recomputed from the edited endpoints before the change is
                        // passed to AECManager.
                        wallToTrim.Length = wallToTrim.CenterLine.p1.GetDistanceTo(wallToTrim.CenterLine.p2);
                        wallToTrim.TransparentVisualization = false;
                        AECManager.ChangeElement(wallToTrim, false);
                    }
                    catch(Exception ex)
                    {
                        // Errors are logged, not rethrown; the finally block still resets the
                        // tool.
                        Logging.Log(this, "TransferPoint", ex.Message, LoggingType.ERROR);
                    }
                    finally
                    {
                        if(viewManEnableToggle) document.EnableAllViewMans(true);
                        // Clearing every field returns the tool to step one, and UpdateCursor then
                        // installs a CursorChooseObject.
                        wallToTrim = null;
                        trimmingWall = null;
                        wallStartPoint = null;
                        wallEndPoint = null;
                        wallDirection = null;
                        UpdateCursor();
                    }
                }
            }

            return Tool.Result.CONTINUE;
           }

        /// <summary>
        /// Rebuilds the preview lines from the current state on each call. Drawing needs a
        /// TrimWallCursor, so once UpdateCursor has installed a CursorChooseObject only the base
        /// drawing happens. Each outline below is the closed loop through the four TopViewEdges
        /// points at the wall's UpperLevel.
        /// </summary>
        protected override void CreateCursorLines3D(IViewMapGeo viewMap)

        {
            base.CreateCursorLines3D(viewMap);
            TrimWallCursor trimWallCursor = this.Cursor as TrimWallCursor;
            if(trimWallCursor == null) return;
            this.FormCursor = System.Windows.Forms.Cursors.Default;
            trimWallCursor.Lines3DClear();
            // Step two with nothing hovered: outline the picked wall.
            if(wallToTrim != null && CurrentWall == null)
            {
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel));
                return;
            }
            // Step one: outline the hovered candidate.
            if(wallToTrim == null && CurrentWall != null)
            {
                trimWallCursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[0].x, CurrentWall.TopViewEdges[0].y, CurrentWall.UpperLevel, CurrentWall.TopViewEdges[1].x, CurrentWall.TopViewEdges[1].y, CurrentWall.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[1].x, CurrentWall.TopViewEdges[1].y, CurrentWall.UpperLevel, CurrentWall.TopViewEdges[2].x, CurrentWall.TopViewEdges[2].y, CurrentWall.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[2].x, CurrentWall.TopViewEdges[2].y, CurrentWall.UpperLevel, CurrentWall.TopViewEdges[3].x, CurrentWall.TopViewEdges[3].y, CurrentWall.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(CurrentWall.TopViewEdges[3].x, CurrentWall.TopViewEdges[3].y, CurrentWall.UpperLevel, CurrentWall.TopViewEdges[0].x, CurrentWall.TopViewEdges[0].y, CurrentWall.UpperLevel));
                return;
            }
            if(wallToTrim == null)
            {
                return;
            }
            // Reached when a wall is hovered but trimmingWall has been cleared, as after the
            // parallel case below; only the picked wall is outlined.
            if(trimmingWall == null)
            {
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel));
                trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel));
                return;
            }
            // As in the click check, both directions are tested here, so the No cursor shows
            // exactly when a click would be refused.
            if(wallToTrim.HasFixedIntersection(trimmingWall) || trimmingWall.HasFixedIntersection(wallToTrim))
            {
                this.FormCursor = System.Windows.Forms.Cursors.No;
                return;
            }
            // Outline the trimming wall, then intersect the two centre lines.
            trimWallCursor.Lines3DAddLine(new Line3(trimmingWall.TopViewEdges[0].x, trimmingWall.TopViewEdges[0].y, trimmingWall.UpperLevel, trimmingWall.TopViewEdges[1].x, trimmingWall.TopViewEdges[1].y, trimmingWall.UpperLevel));
            trimWallCursor.Lines3DAddLine(new Line3(trimmingWall.TopViewEdges[1].x, trimmingWall.TopViewEdges[1].y, trimmingWall.UpperLevel, trimmingWall.TopViewEdges[2].x, trimmingWall.TopViewEdges[2].y, trimmingWall.UpperLevel));
            trimWallCursor.Lines3DAddLine(new Line3(trimmingWall.TopViewEdges[2].x, trimmingWall.TopViewEdges[2].y, trimmingWall.UpperLevel, trimmingWall.TopViewEdges[3].x, trimmingWall.TopViewEdges[3].y, trimmingWall.UpperLevel));
            trimWallCursor.Lines3DAddLine(new Line3(trimmingWall.TopViewEdges[3].x, trimmingWall.TopViewEdges[3].y, trimmingWall.UpperLevel, trimmingWall.TopViewEdges[0].x, trimmingWall.TopViewEdges[0].y, trimmingWall.UpperLevel));
            Vector2 wallP1 = new Vector2(wallToTrim.CenterLine.p1);
            Vector2 wallP2 = new Vector2(wallToTrim.CenterLine.p2);
            Vector2 trimmingWallP1 = new Vector2(trimmingWall.CenterLine.p1);
            Vector2 trimmingWallP2 = new Vector2(trimmingWall.CenterLine.p2);
            Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines(wallP1, wallP2, trimmingWallP1, trimmingWallP2);
            if(intersection.Hit)
            {
                Vector2 direction = new Vector2(wallToTrim.Direction);
                double distanceWP1 = wallP1.GetDistanceTo(intersection.IntersectionPoint);
                double distanceWP2 = wallP2.GetDistanceTo(intersection.IntersectionPoint);
                // An intersection at either endpoint of wallToTrim leaves nothing to trim or
                // extend, so only the picked wall's outline is added.
                if(Util.NearZero(distanceWP1) || Util.NearZero(distanceWP2))
                {
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel));
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel));
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel));
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel));
                    return;
                }
                // Unit vectors from each endpoint toward the intersection show where it lies along
                // the wall. With Direction (1,0), p1=(0,0), p2=(4,0): intersection (6,0) gives
                // (1,0) twice, the first branch; (-2,0) gives (-1,0) twice, the second; (3,0)
                // gives (1,0) and (-1,0), the third.
                Vector2 normalizedWP1 = intersection.IntersectionPoint.SubtractNormalized(wallP1);
                Vector2 normalizedWP2 = intersection.IntersectionPoint.SubtractNormalized(wallP2);
                if(normalizedWP1.NearEqual(normalizedWP2) && normalizedWP1.NearEqual(direction))
                {
                    // Intersection ahead of both endpoints along Direction: the preview runs from
                    // p2 to the intersection, with the end taking the wall's LowerLevel as z.
                    wallStartPoint = new Vector3(wallToTrim.CenterLine.p2);
                    wallEndPoint = new Vector3(intersection.IntersectionPoint, wallToTrim.LowerLevel);
                    Line3 wallLine = new Line3(this.wallStartPoint, this.wallEndPoint);
                    Poly3ExList cursorPolys = wallToTrim.CursorPolys(wallLine, viewMap);
                    // When CursorPolys returns null there is no return, and only the trimming
                    // wall's outline remains drawn.
                    if(cursorPolys != null)
                    {
                        trimWallCursor.Lines3DAddPolys(cursorPolys);
                        return;
                    }
                }
                else if(normalizedWP1.NearEqual(normalizedWP2) && normalizedWP1.NearEqual(direction.Inverted()))
                {
                    // Intersection behind both endpoints: the preview starts at p1.
                    wallStartPoint = new Vector3(wallToTrim.CenterLine.p1);
                    wallEndPoint = new Vector3(intersection.IntersectionPoint, wallToTrim.LowerLevel);
                    Line3 wallLine = new Line3(this.wallStartPoint, this.wallEndPoint);
                    Poly3ExList cursorPolys = wallToTrim.CursorPolys(wallLine, viewMap);
                    if(cursorPolys != null)
                    {
                        trimWallCursor.Lines3DAddPolys(cursorPolys);
                        return;
                    }
                }
                else if(normalizedWP1.NearEqual(direction) && normalizedWP2.NearEqual(direction.Inverted()))
                {
                    // Intersection between the endpoints: the preview also starts at p2.
                    wallStartPoint = new Vector3(wallToTrim.CenterLine.p2);
                    wallEndPoint = new Vector3(intersection.IntersectionPoint, wallToTrim.LowerLevel);
                    Line3 wallLine = new Line3(this.wallStartPoint, this.wallEndPoint);
                    Poly3ExList cursorPolys = wallToTrim.CursorPolys(wallLine, viewMap);
                    if(cursorPolys != null)
                    {
                        trimWallCursor.Lines3DAddPolys(cursorPolys);
                        return;
                    }
                }
            }
            else
            {
                // With no hit and parallel or opposite directions, the No cursor is shown, the
                // trimming wall is dropped so a click does nothing, and the picked wall's outline
                // replaces the lines drawn so far; other misses keep only the trimming wall's
                // outline.
                if(wallToTrim.Direction.NearEqual(trimmingWall.Direction) || wallToTrim.Direction.NearEqual(trimmingWall.Direction.Inverted()))
                {
                    trimWallCursor.Lines3DClear();
                    this.FormCursor = System.Windows.Forms.Cursors.No;
                    trimmingWall = null;
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel));
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[1].x, wallToTrim.TopViewEdges[1].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel));
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[2].x, wallToTrim.TopViewEdges[2].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel));
                    trimWallCursor.Lines3DAddLine(new Line3(wallToTrim.TopViewEdges[3].x, wallToTrim.TopViewEdges[3].y, wallToTrim.UpperLevel, wallToTrim.TopViewEdges[0].x, wallToTrim.TopViewEdges[0].y, wallToTrim.UpperLevel));
                }
            }
        }

        /// <summary>
        /// Once a wall to trim exists, the hovered wall becomes the trimming wall without being
        /// compared to wallToTrim; losing the hover also drops the preview points.
        /// </summary>
        protected override void OnCurrentObjectChanged()
        {
            base.OnCurrentObjectChanged();

            if(wallToTrim == null) return;
            trimmingWall = CurrentWall;
            if(trimmingWall == null)
            {
                wallStartPoint = null;
                wallEndPoint = null;
            }
        }

        /// <summary>
        /// Refreshes the views before and after creating a new cursor instance: the choose cursor
        /// in step one, a TrimWallCursor in step two.
        /// </summary>
        private void UpdateCursor()
        {
            this.UpdateAllViews(ViewUpdateReason.NONE);

            if(wallToTrim == null)
            {
                cursor = new CursorChooseObject(this);
            }
            else
            {
                cursor = new TrimWallCursor(this);
            }
            this.UpdateAllViews(ViewUpdateReason.END_RECALC);
        }
    }
}
