/*
 * Lets the user edit a chain of interim walls held by an owning WallTool by typing numbers. The
 * tool tracks a current index and wall in that chain, plus the side that lengths and angles are
 * measured on, and a ToolNumericInputControl calls back to change length, angle, side or index.
 * Each geometry edit follows the same path: remove all chain walls from the views, reshape the
 * current wall, shift the following walls by the same displacement, re-intersect the current wall,
 * then rebuild and reinsert every wall. Finish commits the remaining walls as permanent walls
 * under one undo text. Undo and redo buttons stay disabled while the tool is active.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa;
using Torvolio.CyCore.UndoRedo;
using Torvolio.PlugIns.ConstructionalParts.Wall;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyCore.Collections;

namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class NumInputWallTool : Tool
    {
        #region Variables

        /// <summary>
        /// Owns the wall chain (Walls), the input mode and CancelAll; this tool edits that list in
        /// place and reorders it in ConnectLastWithFirst.
        /// </summary>
        readonly WallTool m_OwnerTool;
        /// <summary>
        /// Position of m_CurrentWall in m_OwnerTool.Walls; SetCurrentIndex keeps it within
        /// 0..Count-1 by wrapping around.
        /// </summary>
        int m_Index; //current walls index
        /// <summary>
        /// Side that lengths and angles refer to: Center uses the centre line, Left uses
        /// WallSides[2] and top view edges 2 and 3, Right uses WallSides[0] and edges 0 and 1.
        /// </summary>
        Torvolio.CaltaRa.Elements.WallSideNumInput m_WallSide;
        /// <summary>
        /// Expected to equal Walls[m_Index]; the edit methods use both the wall and the index, so
        /// the two must agree.
        /// </summary>
        Torvolio.CaltaRa.Elements.BaseWall m_CurrentWall; //current wall

        #endregion
        #region Construct/Destroy
        /// <summary>
        /// The owner tool must hold at least one wall, because Walls[0] is read directly; editing
        /// starts at the first wall, with the side taken from the owner's input mode and Center as
        /// the default.
        /// </summary>
        public NumInputWallTool(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode, WallTool tool)
            : base(doc, foil, undoText, cursor, exclusiveMode)
        {
            m_OwnerTool = tool;
            m_Index = 0;
            m_CurrentWall = m_OwnerTool.Walls[0];
            m_WallSide = Torvolio.CaltaRa.Elements.WallSideNumInput.Center;
            if (m_OwnerTool.Mode == WallTool.InputMode.Left)
                m_WallSide = Torvolio.CaltaRa.Elements.WallSideNumInput.Left;
            if (m_OwnerTool.Mode == WallTool.InputMode.Right)
                m_WallSide = Torvolio.CaltaRa.Elements.WallSideNumInput.Right;

            // Replaces the undoText passed in with the walls resource string, which Finish uses
            // when inserting the chain.
            this.undoText = ResourceHelper.GetString("strWalls");

            // The control receives this tool so it can call the public setters below.
            optionsControl = new ToolNumericInputControl(this);
        }
        #endregion
        /// <summary>
        /// Excludes all walls
        /// </summary>
        public void CancelAll()
        {
            // Delegates to the owner tool; Finish calls this on abort before committing whatever
            // Walls still contains.
            m_OwnerTool.CancelAll();
        }
        /// <summary>
        /// Sets current wall length
        /// </summary>
        /// <param name="newLength">New Length</param>
        public void SetCurrentLength(double newLength)
        {
            // Zero lengths and lengths already equal to the current side length return early, so
            // no geometry or view work happens.
            if (Util.NearZero(newLength) || Util.NearEqual(GetWallSideLength(), newLength)) return;

            // View managers are off for the whole edit and are switched back on in finally only
            // when this call reports they had been enabled.
            bool oldEnableUndoMode = Document.DisableAllViewMans(ViewManEnableToggleFlags.Interim);
            try
            {
                double delta;

                // Every chain wall leaves the views before its geometry changes and returns after
                // Rebuild in the last loop.
                for (int i = 0; i < m_OwnerTool.Walls.Count; i++)
                    document.ViewManRemove(m_OwnerTool.Walls[i], false);

                // The delta is measured on the chosen side but applied to the centre line; for
                // example, a side length of 4.0 with input 5.5 gives a delta of 1.5.
                delta = newLength - GetWallSideLength(); //diffrent between new length and current length

                // Only the end point moves along the wall direction, so the start stays fixed;
                // Length is recomputed from the new centre line, not set to newLength, because a
                // Left or Right side length can differ from the centre length.
                m_CurrentWall.CenterLine.p2 = m_CurrentWall.CenterLine.p2 + delta * m_CurrentWall.Direction;
                m_CurrentWall.Length = m_CurrentWall.CenterLine.p1.GetDistanceTo(m_CurrentWall.CenterLine.p2);

                // The current wall's geometry is rebuilt from its new centre line before the
                // following walls are shifted and intersections are redone.
                m_CurrentWall.BuildPrimalGeometry(true);

                //Moves all walls after selected wall
                for (int i = m_Index; i < m_OwnerTool.Walls.Count; i++)
                    if (m_OwnerTool.Walls[i] != m_CurrentWall)
                        m_OwnerTool.Walls[i].Move(m_CurrentWall.Direction * delta, false);

                //Remove wall from intersections and insert again
                BaseObjectCollList list = new BaseObjectCollList();
                // The current wall is taken out of wall intersection and added back, with the same
                // list passed to both calls; only this wall is re-intersected.
                WallIntersector.RemoveOneWallEx(m_CurrentWall, m_CurrentWall.Foil, m_CurrentWall.ParentStory, false, list);
                WallIntersector.AddOneWall(m_CurrentWall, m_CurrentWall.Foil, IntersectionMode.SingleIntersection, false, false, list);

                //Recreates all walls
                for (int i = 0; i < m_OwnerTool.Walls.Count; i++)
                {
                    // Every wall is rebuilt, not just the moved ones, before it is reinserted into
                    // the views.
                    m_OwnerTool.Walls[i].Rebuild(false, false);
                    document.ViewManInsert(m_OwnerTool.Walls[i], false);
                }
            }
            finally { if (oldEnableUndoMode) document.EnableAllViewMans(true); }
        }
        /// <summary>
        /// Sets current wall Angle 
        /// </summary>
        /// <param name="angle">New angle</param>
        public void SetCurrentAngle(double angle)
        {
            // Same pattern as SetCurrentLength: views off, walls removed, geometry changed, walls
            // rebuilt and reinserted, views restored in finally.
            bool oldEnableUndoMode = Document.DisableAllViewMans(ViewManEnableToggleFlags.Interim);
            try
            {
                for (int i = 0; i < m_OwnerTool.Walls.Count; i++)
                    document.ViewManRemove(m_OwnerTool.Walls[i], false);

                // The side's current length is kept and reapplied along the new direction; only
                // the direction changes.
                double start_length = GetWallSideLength(); //current wall length
                Vector3 v3d = new Vector3(m_CurrentWall.CenterLine.p2), move_diff = null;
                Vector2 startPoint = new Vector2(m_CurrentWall.CenterLine.p1), v2d, pointD3d, point1, point2, direction;
                Torvolio.CaltaRa.Elements.WallSideNumInput wall_side = m_WallSide;

                /*Depends on room side with which user was input number.
                 * Calculates walls new coordinates then sets walls centerline */
                direction = new Vector2(Vector2.Vector2FromAngle(angle)).Normalized();
                // The fixed point depends on the side: the centre start for Center,
                // TopViewEdgesIntersected[3] for Left, [0] for Right. The new far point is that
                // start plus the length along the direction.
                switch (wall_side)
                {
                    case Torvolio.CaltaRa.Elements.WallSideNumInput.Center:
                        // For Center only p2 moves; for example, p1 at (0,0), length 4 and
                        // direction (0,1) put p2 at (0,4), and move_diff is the new p2 minus the
                        // old p2.
                        Vector2 v = new Vector2(m_CurrentWall.CenterLine.p2);
                        v2d = startPoint.AddedToPoint(start_length, direction);
                        move_diff = new Vector3(v2d.Subtracted(v));
                        m_CurrentWall.CenterLine.p2.x = v2d.x;
                        m_CurrentWall.CenterLine.p2.y = v2d.y;
                        break;
                    case Torvolio.CaltaRa.Elements.WallSideNumInput.Left:
                        v3d.x = m_CurrentWall.TopViewEdgesIntersected[2].x;
                        v3d.y = m_CurrentWall.TopViewEdgesIntersected[2].y;
                        startPoint = m_CurrentWall.TopViewEdgesIntersected[3];
                        v2d = startPoint.AddedToPoint(start_length, direction);
                        pointD3d = v2d.AddedToPoint(m_CurrentWall.Thickness / 2, direction.PerpendicularedRight());
                        point1 = startPoint.AddedToPoint(m_CurrentWall.Thickness / 2, direction.PerpendicularedRight());
                        m_CurrentWall.CenterLine.p1.x = point1.x;
                        m_CurrentWall.CenterLine.p1.y = point1.y;
                        m_CurrentWall.CenterLine.p2.x = pointD3d.x;
                        m_CurrentWall.CenterLine.p2.y = pointD3d.y;
                        move_diff = new Vector3(v2d.Subtracted(m_CurrentWall.TopViewEdgesIntersected[2]));
                        break;
                    // Right mirrors Left using edges 0 and 1 and the other perpendicular
                    // direction.
                    case Torvolio.CaltaRa.Elements.WallSideNumInput.Right:
                        v3d.x = m_CurrentWall.TopViewEdgesIntersected[1].x;
                        v3d.y = m_CurrentWall.TopViewEdgesIntersected[1].y;
                        startPoint = m_CurrentWall.TopViewEdgesIntersected[0];
                        v2d = startPoint.AddedToPoint(start_length, direction);
                        pointD3d = v2d.AddedToPoint(m_CurrentWall.Thickness / 2, direction.Perpendiculared());
                        point1 = startPoint.AddedToPoint(m_CurrentWall.Thickness / 2, direction.Perpendiculared());
                        m_CurrentWall.CenterLine.p1.x = point1.x;
                        m_CurrentWall.CenterLine.p1.y = point1.y;
                        m_CurrentWall.CenterLine.p2.x = pointD3d.x;
                        m_CurrentWall.CenterLine.p2.y = pointD3d.y;
                        move_diff = new Vector3(v2d.Subtracted(m_CurrentWall.TopViewEdgesIntersected[1]));
                        break;
                }
                //Moves walls after current wall
                BaseWall nextWall = null;
                // Only walls after the current index shift, by the current wall's end
                // displacement, so the chain stays joined; when the last wall is current, nothing
                // else moves.
                if (m_Index < m_OwnerTool.Walls.Count - 1)
                    nextWall = m_OwnerTool.Walls[m_Index + 1];
                if (nextWall != null)
                    for (int i = m_Index + 1; i < m_OwnerTool.Walls.Count; i++)
                        m_OwnerTool.Walls[i].Move(move_diff, false);
                //Remove wall from intersections and insert again
                BaseObjectCollList list = new BaseObjectCollList();
                WallIntersector.RemoveOneWallEx(m_CurrentWall, m_CurrentWall.Foil, m_CurrentWall.ParentStory, false, list);
                // The wall is reset after leaving intersection and before rejoining with its new
                // centre line.
                m_CurrentWall.Reset();
                WallIntersector.AddOneWall(m_CurrentWall, m_CurrentWall.Foil, IntersectionMode.SingleIntersection, false, false, list);

                //Recreates all walls
                for (int i = 0; i < m_OwnerTool.Walls.Count; i++)
                {
                    m_OwnerTool.Walls[i].Rebuild(false, false);
                    document.ViewManInsert(m_OwnerTool.Walls[i], false);
                }
            }
            finally { if (oldEnableUndoMode) document.EnableAllViewMans(true); }
        }
        /// <summary>
        /// Connects last wall with firstone or firstone with lastone 
        /// </summary>
        public void ConnectLastWithFirst()
        {
            // Works only when the current wall is at either end of the chain and the chain has at
            // least two walls; otherwise nothing changes.
            if (m_Index != 0 && m_Index != OwnerTool.Walls.Count - 1) return;
            if (OwnerTool.Walls.Count < 2) return;
            Torvolio.CaltaRa.Elements.BaseWall firstW = OwnerTool.Walls[0];
            Torvolio.CaltaRa.Elements.BaseWall lastW = OwnerTool.Walls[OwnerTool.Walls.Count - 1];
            bool oldEnableUndoMode = Document.DisableAllViewMans(ViewManEnableToggleFlags.Interim);
            try
            {
                for (int i = 0; i < m_OwnerTool.Walls.Count; i++)
                    document.ViewManRemove(m_OwnerTool.Walls[i], false);

                /**
                 * Depends on room side with which user was input number.
                 * Sets last walls start points or first walls end points values.
                 */
                Torvolio.CaltaRa.Elements.BaseWall currentWall = firstW;
                // If the first wall is current, its start is brought to the last wall's end; if
                // the last wall is current, its end is brought to the first wall's start.
                if (m_Index == 0) //First wall is current
                {
                    switch (m_WallSide)
                    {
                        // Center copies the point directly, so the two centre lines meet exactly.
                        case Torvolio.CaltaRa.Elements.WallSideNumInput.Center:
                            firstW.CenterLine.p1.CopyValuesFrom(lastW.CenterLine.p2);
                            break;
                        // Left takes the line between the two walls' edge [2] points as the new
                        // face and places the first wall's centre line half its thickness to the
                        // right; both centre line ends are replaced, so the wall's direction
                        // changes too.
                        case Torvolio.CaltaRa.Elements.WallSideNumInput.Left:
                            Vector2 p1 = new Vector2(lastW.TopViewEdges[2]), startPos, direction;
                            Vector2 p2 = firstW.TopViewEdges[2];
                            direction = p2.SubtractNormalized(p1);
                            startPos = p2.AddedToPoint(firstW.Thickness / 2, direction.PerpendicularedRight());
                            Vector2 endPos = p1.AddedToPoint(firstW.Thickness / 2, direction.PerpendicularedRight());
                            firstW.CenterLine.p1.x = endPos.x;
                            firstW.CenterLine.p1.y = endPos.y;
                            firstW.CenterLine.p2.x = startPos.x;
                            firstW.CenterLine.p2.y = startPos.y;
                            break;
                        case Torvolio.CaltaRa.Elements.WallSideNumInput.Right:
                            // Right mirrors Left with edge [1] points and the other perpendicular.
                            p1 = new Vector2(lastW.TopViewEdges[1]);                            
                            p2 = firstW.TopViewEdges[1];
                            direction = p2.SubtractNormalized(p1);
                            startPos = p2.AddedToPoint(firstW.Thickness / 2, direction.Perpendiculared());
                            endPos = p1.AddedToPoint(firstW.Thickness / 2, direction.Perpendiculared());
                            firstW.CenterLine.p1.x = endPos.x;
                            firstW.CenterLine.p1.y = endPos.y;
                            firstW.CenterLine.p2.x = startPos.x;
                            firstW.CenterLine.p2.y = startPos.y;
                            break;
                    }
                    firstW.intersectAtBeginning = true;
                    // Walls[1] is accessed here, which is one reason two walls are required.
                    OwnerTool.Walls[1].intersectAtBeginning = false;
                }
                else //Lastwall is current
                {
                    switch (m_WallSide)
                    {
                        case Torvolio.CaltaRa.Elements.WallSideNumInput.Center:
                            lastW.CenterLine.p2.CopyValuesFrom(firstW.CenterLine.p1);
                            break;
                        // For the last wall, edges [3] (Left) and [0] (Right) are used, so lastW
                        // runs from its own edge point to the first wall's edge point, offset by
                        // half its own thickness.
                        case Torvolio.CaltaRa.Elements.WallSideNumInput.Left:
                            Vector2 p1 = new Vector2(lastW.TopViewEdges[3]), startPos, direction;
                            Vector2 p2_ = new Vector2(firstW.TopViewEdges[3]);
                            direction = p2_.SubtractNormalized(p1);
                            startPos = p2_.AddedToPoint(lastW.Thickness / 2, direction.PerpendicularedRight());
                            Vector2 endPos = p1.AddedToPoint(lastW.Thickness / 2, direction.PerpendicularedRight());
                            lastW.CenterLine.p1.x = endPos.x;
                            lastW.CenterLine.p1.y = endPos.y;
                            lastW.CenterLine.p2.x = startPos.x;
                            lastW.CenterLine.p2.y = startPos.y;
                            break;
                        case Torvolio.CaltaRa.Elements.WallSideNumInput.Right:
                            p1 = new Vector2(lastW.TopViewEdges[0]);
                            p2_ = new Vector2(firstW.TopViewEdges[0]);
                            direction = p2_.SubtractNormalized(p1);
                            startPos = p2_.AddedToPoint(lastW.Thickness / 2, direction.Perpendiculared());
                            endPos = p1.AddedToPoint(lastW.Thickness / 2, direction.Perpendiculared());
                            lastW.CenterLine.p1.x = endPos.x;
                            lastW.CenterLine.p1.y = endPos.y;
                            lastW.CenterLine.p2.x = startPos.x;
                            lastW.CenterLine.p2.y = startPos.y;
                            break;
                    }
                    // The first wall is flagged to intersect at its beginning and the last wall is
                    // not.
                    firstW.intersectAtBeginning = true;
                    lastW.intersectAtBeginning = false;
                    currentWall = lastW;
                }
                // Only the reshaped wall has its geometry and intersections rebuilt.
                currentWall.BuildPrimalGeometry(true);

                //Removes wall from intersections and inserts them again
                BaseObjectCollList list = new BaseObjectCollList();
                WallIntersector.RemoveOneWallEx(currentWall, currentWall.Foil, currentWall.ParentStory, false, list);
                WallIntersector.AddOneWall(currentWall, currentWall.Foil, IntersectionMode.SingleIntersection, false, false, list);

                // The same list is reused to reorder the chain after the intersection calls.
                list.Clear();
                // If currenwall is firstwall walls indexes moved left, else walls are moved right
                if (m_Index == 0)
                {
                    // First wall current: rotate left, so [A,B,C] becomes [B,C,A]; the closing
                    // wall A is now last, and m_Index moves to Count-1 so it stays current.
                    for (int i = 1; i < m_OwnerTool.Walls.Count; i++)
                        list.Add(m_OwnerTool.Walls[i]);
                    list.Add(m_OwnerTool.Walls[0]);

                    m_OwnerTool.Walls.Clear();
                    for (int i = 0; i < list.Count; i++)
                        m_OwnerTool.Walls.Add((Torvolio.CaltaRa.Elements.BaseWall)list[i]);

                    m_Index = m_OwnerTool.Walls.Count - 1;
                }
                else
                {
                    // Last wall current: rotate right, so [A,B,C] becomes [C,A,B]; the closing
                    // wall C is now first and current at index 0.
                    list.Add(m_OwnerTool.Walls[m_OwnerTool.Walls.Count - 1]);
                    for (int i = 0; i < m_OwnerTool.Walls.Count - 1; i++)
                        list.Add(m_OwnerTool.Walls[i]);

                    m_OwnerTool.Walls.Clear();
                    for (int i = 0; i < list.Count; i++)
                        m_OwnerTool.Walls.Add((Torvolio.CaltaRa.Elements.BaseWall)list[i]);

                    m_Index = 0;
                }
                //Recreates walls
                for (int i = 0; i < m_OwnerTool.Walls.Count; i++)
                {
                    // Rebuilds and reinserts all walls into the views after the reordering.
                    m_OwnerTool.Walls[i].Rebuild(false, false);
                    document.ViewManInsert(m_OwnerTool.Walls[i], false);
                }
            }
            finally { if (oldEnableUndoMode) document.EnableAllViewMans(true); }
            //Updates walls parameters
            ToolNumericInputControl optionsControl2 = optionsControl as ToolNumericInputControl;
            // The control is refreshed after the views are back on, because the current wall's
            // length and angle have changed.
            if (optionsControl2 != null)
            {
                optionsControl2.CurrentLength = GetWallSideLength();
                optionsControl2.CurrentAngle = GetAngle();
            }
        }
        /// <summary>
        /// Sets current wall side
        /// </summary>
        /// <param name="wallSide">New wall side</param>
        public void SetCurrentWallSide(Torvolio.CaltaRa.Elements.WallSideNumInput wallSide)
        {
            m_WallSide = wallSide;
            // Moves the side marker on the current wall to the new side; only the length is
            // refreshed, because the angle is read from the centre line regardless of side.
            m_CurrentWall.AddWallSideLine(m_WallSide, true);

            ToolNumericInputControl control2 = optionsControl as ToolNumericInputControl;
            if (control2 != null)
                control2.CurrentLength = GetWallSideLength();
        }
        /// <summary>
        /// Sets current wall index
        /// </summary>
        /// <param name="forward">Index increases or decreases</param>
        public void SetCurrentIndex(bool forward)
        {
            // Clears the marker on the old wall first, so only the current wall shows one.
            m_CurrentWall.AddWallSideLine(Torvolio.CaltaRa.Elements.WallSideNumInput.None, true);
            if (forward)
            {
                // Index wraps at both ends; with 3 walls, forward from 2 gives 0, and backward
                // from 0 gives 2.
                m_Index += 1;
                if (m_Index >= m_OwnerTool.Walls.Count)
                    m_Index = 0; 
            }
            else
            {
                m_Index -= 1; 
                if (m_Index < 0)
                    m_Index = m_OwnerTool.Walls.Count - 1;
            }

            // Keeps m_CurrentWall in step with the new index before its marker is drawn.
            m_CurrentWall = m_OwnerTool.Walls[m_Index];
            m_CurrentWall.AddWallSideLine(m_WallSide, true);

            ToolNumericInputControl optionsControl2 = optionsControl as ToolNumericInputControl;
            if (optionsControl2 != null)
            {
                optionsControl2.CurrentLength = GetWallSideLength();
                optionsControl2.CurrentAngle = GetAngle();
            }
        }
        public override Tool.Result Finish(bool aborted)
        {
            // On abort, the owner's CancelAll runs first; any walls still in the chain afterwards
            // are committed below.
            if (aborted)
                CancelAll();
            if (m_OwnerTool.Walls.Count > 0)
            {
                bool oldEnableUndoMode = Document.DisableAllViewMans(ViewManEnableToggleFlags.Interim);
                m_CurrentWall.AddWallSideLine(Torvolio.CaltaRa.Elements.WallSideNumInput.None, true);

                try
                {
                    BaseObjectCollList list = new BaseObjectCollList();

                    foreach (Torvolio.CaltaRa.Elements.BaseWall wall in m_OwnerTool.Walls)
                    {
                        // Each wall is made permanent and set to intersect at both ends before
                        // reinsertion.
                        wall.IsInterim = false;
                        wall.intersectAtBeginning = true;
                        wall.intersectAtEnd = true;

                        list.Add(wall);
                    }

                    // Walls are removed directly without an undo record and reset, then inserted
                    // together under undoText.
                    document.Remove(list, Torvolio.CyCore.Document.UndoMode.DirectExecute);

                    foreach (IBaseObject obj in list)
                        ((Torvolio.CaltaRa.Elements.BaseWall)obj).Reset();

                    document.Insert(list, foil, undoText);

                    // Empties the owner's chain, because these walls now belong to the document.
                    m_OwnerTool.Walls.Clear();
                }
                finally { if (oldEnableUndoMode) document.EnableAllViewMans(true); }
            }

            return base.Finish(aborted);
        }
        /// <summary>
        /// Clicked points go to the base class but are always reported as processed; the values
        /// come from the numeric control.
        /// </summary>
        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);
            return Result.TransferPointProcessed;
        }
        public override void OnActivate()
        {
            base.OnActivate();
            ToolNumericInputControl toolControl = optionsControl as ToolNumericInputControl;
            // Fills the control with the current wall's length and angle and shows its side
            // marker, but only when the options control is a ToolNumericInputControl.
            if (toolControl != null)
            {
                toolControl.CurrentLength = GetWallSideLength();
                toolControl.CurrentAngle = GetAngle();
                m_CurrentWall.AddWallSideLine(m_WallSide, true);
            }

            // Undo and redo stay off while the interim walls are edited; OnDeactivate turns them
            // back on.
            Application.EnableUndoButton(false);
            Application.EnableRedoButton(false);
        }
        public override void OnDeactivate(Result result)
        {
            base.OnDeactivate(result);

            Application.EnableUndoButton(true);
            Application.EnableRedoButton(true);
        }
        //Returns wall side length
        private double GetWallSideLength()
        {
            // Center and any other side use the stored Length; Left and Right use the straight
            // distance from the start of the first segment to the end of the last segment of
            // WallSides[2] or WallSides[0].
            double result = m_CurrentWall.Length;
            switch (m_WallSide)
            {
                case Torvolio.CaltaRa.Elements.WallSideNumInput.Left:
                    result = ((Line2)m_CurrentWall.WallSides[2].Segments[0]).p1.GetDistanceTo(((Line2)m_CurrentWall.WallSides[2].Segments[m_CurrentWall.WallSides[2].Segments.Count - 1]).p2);
                    break;
                case Torvolio.CaltaRa.Elements.WallSideNumInput.Right:
                    result = ((Line2)m_CurrentWall.WallSides[0].Segments[0]).p1.GetDistanceTo(((Line2)m_CurrentWall.WallSides[0].Segments[m_CurrentWall.WallSides[0].Segments.Count - 1]).p2);
                    break;
            }

            return result;
        }
        //Returns wall angle
        private double GetAngle()
        {
            // Direction of the centre line from p1 to p2, independent of the chosen side.
            return (m_CurrentWall.CenterLine.p2 - m_CurrentWall.CenterLine.p1).Angle;
        }

        #region Properties
        /// <summary>
        /// CurrentWall and CurrentIndex set independently, so a caller changing one must change the
        /// other to keep CurrentWall equal to Walls[CurrentIndex].
        /// </summary>
        public BaseWall CurrentWall { get { return m_CurrentWall; } set { m_CurrentWall = value; } }
        public int CurrentIndex { get { return m_Index; } set { m_Index = value; } }
        public Torvolio.CaltaRa.Elements.WallSideNumInput CurrentWallSide { get { return m_WallSide; } set { m_WallSide = value; } }
        public WallTool OwnerTool { get { return m_OwnerTool; } }
        #endregion
    }
}
