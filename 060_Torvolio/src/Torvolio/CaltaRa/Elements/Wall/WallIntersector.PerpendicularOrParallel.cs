/*
 * Joins the top-view outlines of two walls where an end of one meets the other, by editing their
 * chains of WallSegment objects in place. PerpendicularOrParallel handles a DivideRoomWall whose
 * beginning or end lands on a cap of another wall. It moves segment endpoints onto the joint with
 * CopyValuesFrom and relinks them with Connect, so the chain runs from the other wall into the
 * dividing wall's side 0 and returns from its side 2. RunParallel handles walls with equal or
 * opposite directions: when a corner of one lies on a long face of the other and a set of
 * OnLineSegment checks pass, it cross-links the two walls' chains on both faces. Both methods
 * mutate the walls' WallSides lists and the segments' endpoints and links only on paths that
 * return true; every false path leaves them as they were.
 */
using System;
using System.Linq;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// The corners in TopViewEdgesIntersected bound the sides as the code pairs them: side 0
        /// runs from corner 0 to corner 1, side 1 from 1 to 2, side 2 from 2 to 3, and side 3 from
        /// 3 back to 0. So at corner 0 the last segment of side 3 meets the first of side 1's
        /// neighbour, side 0. Side 3 is the beginning cap (corners 3 and 0) and side 1 is the end
        /// cap (corners 1 and 2). Every match first tries an exact corner, then a point inside the
        /// cap.
        /// </summary>
        private static bool PerpendicularOrParallel(
            BaseWall currentWall, IntersectionLocation currentIntersection,
            BaseWall wallIntersected, IntersectionLocation intersectionLocation)
        {
            // Two dividing walls are never joined here. A current wall that is not a
            // DivideRoomWall skips the whole body below and also returns false.
            if (currentWall is DivideRoomWall && wallIntersected is DivideRoomWall)
                return false;

            // The joint point is built from the dividing wall's centre-line end; its values are
            // written into the endpoints of every segment that gets snapped.
            Vector2 currentWallEdgeOnIntersection = null;
            // Segments of the intersected wall are named by side: first is from side 0, check1
            // from side 1, check2 from side 2 and leftover from side 3. soloSegment and second are
            // the dividing wall's side-0 and side-2 segments at the joint.
            WallSegment soloSegment = null, first = null, second = null, check1 = null, check2 = null, leftover = null;
            // These two directions are compared against Perpendiculared and PerpendicularedRight
            // to tell which way the dividing wall turns off the other wall; NearEqual decides the
            // match, so a wall that fits neither turn goes to the general branches.
            Vector2 currentDirection = new Vector2(currentWall.Direction);
            Vector2 intersectedDirection = new Vector2(wallIntersected.Direction);
            bool areWallsParallel = currentDirection.NearEqual(intersectedDirection.Perpendiculared()) ||
                currentDirection.NearEqual(intersectedDirection.PerpendicularedRight());

            // Only this branch does any work; everything else reaches the final return false.
            if(currentWall is DivideRoomWall)
            {
                switch(currentIntersection)
                {
                    // At its beginning the dividing wall's side 0 starts at the joint and its side
                    // 2 ends there. That is why the first segment of side 0 and the last of side 2
                    // (the false argument) are taken, and why their p1 and p2 respectively are the
                    // endpoints that move.
                    case IntersectionLocation.Beginning:
                        currentWallEdgeOnIntersection = new Vector2(currentWall.CenterLine.p1);
                        soloSegment = GetSegment(currentWall, 0);
                        second = GetSegment(currentWall, 2, false);
                        switch(intersectionLocation)
                        {
                            // The joint is on the intersected wall's beginning cap, which is side
                            // 3 between corners 3 and 0.
                            case IntersectionLocation.Beginning:
                                // The joint sits exactly on corner 3, where side 2 ends and side 3
                                // begins, so the last segment of side 2 and the first of side 3
                                // are the ones cut.
                                if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[3]))
                                {
                                    leftover = GetSegment(wallIntersected, 3);
                                    check2 = GetSegment(wallIntersected, 2, false);
                                    // If either side has no segment, nothing is changed. Control
                                    // skips the other cases, leaves at the break below and returns
                                    // false.
                                    if(leftover != null && check2 != null)
                                    {
                                        // All four endpoints are set to the same point so the
                                        // chain has no gap at the joint.
                                        check2.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        leftover.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        // Resulting order: the intersected wall's side 2 hands
                                        // over to the dividing wall's side 0. The dividing wall's
                                        // side 2 then hands back to the intersected side 3.
                                        Connect(check2, soloSegment);
                                        Connect(second, leftover);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[0]))
                                {
                                    // The joint is on corner 0 and the wall turns the
                                    // Perpendiculared way. If either segment is missing, the code
                                    // goes on to the general corner-0 case below instead of
                                    // returning.
                                    if(currentDirection.NearEqual(intersectedDirection.Perpendiculared()))
                                    {
                                        first = GetSegment(wallIntersected, 0);
                                        check2 = GetSegment(wallIntersected, 2, false);
                                        if(first != null && check2 != null)
                                        {
                                            // Side 3 is emptied. The chain then jumps from side
                                            // 2's last segment straight to the dividing wall, and
                                            // the whole beginning cap drops out of the outline.
                                            wallIntersected.WallSides[3].Segments.Clear();
                                            // The dividing wall's side 0 is moved to start where
                                            // side 2 ends, not at the joint. second keeps its own
                                            // end point and runs into side 0's first segment.
                                            soloSegment.p1.CopyValuesFrom(check2.p2);
                                            Connect(check2, soloSegment);
                                            Connect(second, first);
                                            return true;
                                        }
                                    }
                                    // General corner-0 case, also reached when the turn branch
                                    // above found a null segment. Side 3 ends at the joint, side 0
                                    // starts there, and the dividing wall is spliced between them.
                                    first = GetSegment(wallIntersected, 0);
                                    leftover = GetSegment(wallIntersected, 3, false);
                                    if(first != null && leftover != null)
                                    {
                                        leftover.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        first.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        Connect(leftover, soloSegment);
                                        Connect(second, first);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.OnLineSegment(wallIntersected.TopViewEdgesIntersected[3],
                                         wallIntersected.TopViewEdgesIntersected[0]))
                                {
                                    // The joint lies strictly inside the beginning cap. In this
                                    // turn the first segment of side 3 is restarted at the end of
                                    // the dividing wall's side 2. The dividing wall's side 0
                                    // starts where side 2 ends, so the cap's run up to the
                                    // dividing wall is bypassed.
                                    if(currentDirection.NearEqual(intersectedDirection.Perpendiculared()))
                                    {
                                        check2 = GetSegment(wallIntersected, 2, false);
                                        leftover = GetSegment(wallIntersected, 3);
                                        if(check2 != null && leftover != null)
                                        {
                                            // Both points copied here already belong to other
                                            // segments. The joint itself is not used, so the ends
                                            // line up with the neighbouring corners rather than
                                            // the centre line.
                                            soloSegment.p1.CopyValuesFrom(check2.p2);
                                            leftover.p1.CopyValuesFrom(second.p2);
                                            Connect(check2, soloSegment);
                                            Connect(second, leftover);
                                            return true;
                                        }
                                    }
                                    // For the other turn the cut is mirrored. Side 3's first
                                    // segment is shortened to end where the dividing wall's side 0
                                    // starts. The dividing wall's side 2 is extended to corner 0,
                                    // where side 0 of the intersected wall begins.
                                    if(currentDirection.NearEqual(intersectedDirection.PerpendicularedRight()))
                                    {
                                        first = GetSegment(wallIntersected, 0);
                                        leftover = GetSegment(wallIntersected, 3);
                                        if(first != null && leftover != null)
                                        {
                                            second.p2.CopyValuesFrom(first.p1);
                                            leftover.p2.CopyValuesFrom(soloSegment.p1);
                                            Connect(leftover, soloSegment);
                                            Connect(second, first);
                                            return true;
                                        }
                                    }

                                    // Neither turn matched, or the segments were missing, so the
                                    // side-3 segment that holds the joint is split in two.
                                    // Example: a run from (0,0) to (0,10) with the joint at (0,4)
                                    // leaves leftover as (0,0)-(0,4). A new piece that starts at
                                    // (0,4) is placed right after it in the list.
                                    leftover = null;
                                    int index = 0;
                                    for(int i = 0; i < wallIntersected.WallSides[3].Segments.Count; i++)
                                    {
                                        WallSegment segment = wallIntersected.WallSides[3].Segments[i];
                                        if(currentWallEdgeOnIntersection.OnLineSegment(segment.p1, segment.p2, true))
                                        {
                                            leftover = segment;
                                            // index points one past the found segment, so the
                                            // insert below keeps the list in chain order.
                                            index = i+1;
                                            break;
                                        }
                                    }
                                    if(leftover != null)
                                    {
                                        // The predecessor is read before any relinking, so it can
                                        // be linked back to leftover at the end.
                                        WallSegment beforeLeftover = leftover.Previous;
                                        WallSegment newLeft = new WallSegment(leftover);
                                        // leftover.Next is read here, before leftover is linked to
                                        // the dividing wall below. After that link it would no
                                        // longer give the original successor that the new piece
                                        // has to take over.
                                        Connect(newLeft, leftover.Next);
                                        leftover.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        newLeft.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        // The new piece enters the side-3 list right after
                                        // leftover, matching its place in the chain.
                                        wallIntersected.WallSides[3].Segments.Insert(index, newLeft);
                                        // leftover now leads into the dividing wall's side 0, the
                                        // dividing wall's side 2 leads into the new piece, and the
                                        // last call relinks leftover to the predecessor captured
                                        // above.
                                        Connect(leftover, soloSegment);
                                        Connect(second,newLeft);
                                        Connect(beforeLeftover, leftover);
                                        return true;
                                    }
                                }
                                // No case matched or a needed segment was null; the method ends
                                // with false.
                                break;
                            // The joint is on the intersected wall's end cap, which is side 1
                            // between corners 1 and 2.
                            case IntersectionLocation.End:
                                // The joint is exactly on corner 1, where side 0 ends and side 1
                                // begins, so the last segment of side 0 and the first of side 1
                                // are snapped to the joint.
                                if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[1]))
                                {
                                    first = GetSegment(wallIntersected, 0, false);
                                    check1 = GetSegment(wallIntersected, 1);
                                    if(first != null && check1!=null)
                                    {
                                        first.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        check1.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        Connect(first, soloSegment);
                                        Connect(second, check1);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[2]))
                                {
                                    // This mirrors the beginning-cap corner-0 case for the
                                    // PerpendicularedRight turn. Side 1 is emptied, and the
                                    // dividing wall's side 0 starts where side 0 of the
                                    // intersected wall ends. If a segment is missing, the general
                                    // corner-2 case below runs instead.
                                    if(currentDirection.NearEqual(intersectedDirection.PerpendicularedRight()))
                                    {
                                        first = GetSegment(wallIntersected, 0, false);
                                        check2 = GetSegment(wallIntersected, 2);
                                        if(first != null && check2 != null)
                                        {
                                            wallIntersected.WallSides[1].Segments.Clear();
                                            soloSegment.p1.CopyValuesFrom(first.p2);
                                            Connect(second, check2);
                                            Connect(first, soloSegment);
                                            return true;
                                        }
                                    }
                                    // General corner-2 case. Side 1 ends at the joint, side 2
                                    // starts there, and the dividing wall is spliced between them
                                    // with all four endpoints snapped.
                                    check1 = GetSegment(wallIntersected, 1, false);
                                    check2 = GetSegment(wallIntersected, 2);
                                    if(check1 != null && check2 != null)
                                    {
                                        check1.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        check2.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        Connect(check1, soloSegment);
                                        Connect(second, check2);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.OnLineSegment(wallIntersected.TopViewEdgesIntersected[1],
                                         wallIntersected.TopViewEdgesIntersected[2]))
                                {
                                    // The joint lies inside the end cap. Side 1 restarts at the
                                    // end of the dividing wall's side 2, and the dividing wall's
                                    // side 0 starts where the intersected side 0 ends, so the
                                    // cap's run between them is bypassed.
                                    if(currentDirection.NearEqual(intersectedDirection.PerpendicularedRight()))
                                    {
                                        first = GetSegment(wallIntersected, 0, false);
                                        check1 = GetSegment(wallIntersected, 1);
                                        if(first != null && check1 != null)
                                        {
                                            check1.p1.CopyValuesFrom(second.p2);
                                            soloSegment.p1.CopyValuesFrom(first.p2);
                                            Connect(first, soloSegment);
                                            Connect(second, check1);
                                            return true;
                                        }
                                    }
                                    // Mirrored turn: side 1's first segment now ends where the
                                    // dividing wall's side 0 starts. The dividing wall's side 2
                                    // reaches to the start of the intersected side 2.
                                    if(currentDirection.NearEqual(intersectedDirection.Perpendiculared()))
                                    {
                                        check2 = GetSegment(wallIntersected, 2);
                                        check1 = GetSegment(wallIntersected, 1);
                                        if(check1 != null && check2 != null)
                                        {
                                            check1.p2.CopyValuesFrom(soloSegment.p1);
                                            second.p2.CopyValuesFrom(check2.p1);
                                            Connect(check1, soloSegment);
                                            Connect(second, check2);
                                            return true;
                                        }
                                    }

                                    // Neither turn applied, so the side-1 segment holding the
                                    // joint is split, as in the beginning-cap split. The successor
                                    // is handed to the new piece before check1 is relinked to the
                                    // dividing wall.
                                    check1 = null;
                                    int index = 0;
                                    for(int i = 0; i < wallIntersected.WallSides[1].Segments.Count; i++)
                                    {
                                        WallSegment segment = wallIntersected.WallSides[1].Segments[i];
                                        if(currentWallEdgeOnIntersection.OnLineSegment(segment.p1, segment.p2, true))
                                        {
                                            check1 = segment;
                                            index = i+1;
                                            break;
                                        }
                                    }
                                    if(check1 != null)
                                    {
                                        WallSegment segmentBefore = check1.Previous;
                                        WallSegment newSegment = new WallSegment(check1);
                                        Connect(newSegment, check1.Next);
                                        check1.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        newSegment.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        wallIntersected.WallSides[1].Segments.Insert(index, newSegment);
                                        Connect(check1, soloSegment);
                                        Connect(second, newSegment);
                                        Connect(segmentBefore, check1);
                                        return true;
                                    }
                                }
                                break;
                        }
                        break;
                    // At its end the dividing wall's side 0 ends at the joint and its side 2
                    // starts there. So soloSegment is side 0's last segment and second is side 2's
                    // first, and the links below run out of soloSegment and into second.
                    case IntersectionLocation.End:
                        currentWallEdgeOnIntersection = new Vector2(currentWall.CenterLine.p2);
                        soloSegment = GetSegment(currentWall, 0, false);
                        second = GetSegment(currentWall, 2);
                        switch(intersectionLocation)
                        {
                            case IntersectionLocation.Beginning:
                                // The joint is exactly on corner 0. For the PerpendicularedRight
                                // turn, side 3 is emptied and side 2's last segment flows straight
                                // into second, whose start is moved to meet it. If that fails, the
                                // general corner-0 splice below runs.
                                if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[0]))
                                {
                                    if(currentDirection.NearEqual(intersectedDirection.PerpendicularedRight()))
                                    {
                                        first = GetSegment(wallIntersected, 0);
                                        check2 = GetSegment(wallIntersected, 2, false);
                                        if(first != null && check2 != null)
                                        {
                                            wallIntersected.WallSides[3].Segments.Clear();
                                            second.p1.CopyValuesFrom(check2.p2);
                                            Connect(check2, second);
                                            Connect(soloSegment, first);
                                            return true;
                                        }
                                    }
                                    // General corner-0 case for the dividing wall's end. The links
                                    // run soloSegment into side 0 of the intersected wall and side
                                    // 3 into second, the reverse direction of the beginning-end
                                    // case.
                                    first = GetSegment(wallIntersected, 0);
                                    leftover = GetSegment(wallIntersected, 3, false);
                                    if(first != null && leftover != null)
                                    {
                                        leftover.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        first.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        Connect(soloSegment, first);
                                        Connect(leftover, second);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[3]))
                                {
                                    check2 = GetSegment(wallIntersected, 2, false);
                                    leftover = GetSegment(wallIntersected, 3);
                                    if(check2 != null && leftover != null)
                                    {
                                        check2.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        leftover.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        Connect(soloSegment, leftover);
                                        Connect(check2, second);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.OnLineSegment(wallIntersected.TopViewEdgesIntersected[3],
                                     wallIntersected.TopViewEdgesIntersected[0]))
                                {
                                    // The joint is inside the beginning cap. Side 3's first
                                    // segment is made to start at the end of soloSegment. second
                                    // starts where side 2 ends, so the cap run before the joint is
                                    // cut out of the chain.
                                    if(currentDirection.NearEqual(intersectedDirection.PerpendicularedRight()))
                                    {
                                        check2 = GetSegment(wallIntersected, 2, false);
                                        leftover = GetSegment(wallIntersected, 3);
                                        if(check2 != null && leftover != null)
                                        {
                                            leftover.p1.CopyValuesFrom(soloSegment.p2);
                                            second.p1.CopyValuesFrom(check2.p2);
                                            Connect(soloSegment, leftover);
                                            Connect(check2, second);
                                            return true;
                                        }
                                    }
                                    // Mirrored turn: side 3's first segment ends where second
                                    // starts, and soloSegment is stretched to corner 0, where side
                                    // 0 begins.
                                    if(currentDirection.NearEqual(intersectedDirection.Perpendiculared()))
                                    {
                                        first = GetSegment(wallIntersected, 0);
                                        leftover = GetSegment(wallIntersected, 3);
                                        if(first != null && leftover != null)
                                        {
                                            leftover.p2.CopyValuesFrom(second.p1);
                                            soloSegment.p2.CopyValuesFrom(first.p1);
                                            Connect(leftover, second);
                                            Connect(soloSegment, first);
                                            return true;
                                        }
                                    }
                                    // If the segment after soloSegment and the one before second
                                    // are both already in side 3's list, the joint counts as made.
                                    // The method returns true without editing anything, which
                                    // keeps a repeated call from splitting side 3 a second time.
                                    WallSegment first1 = soloSegment.Next;
                                    WallSegment second1 = second.Previous;
                                    if(first1!=null && wallIntersected.WallSides[3].Segments.Contains(first1) &&
                                       second1 != null && wallIntersected.WallSides[3].Segments.Contains(second1))
                                    {
                                        return true;
                                    }
                                    // Split the side-3 segment that holds the joint, as above.
                                    // leftover keeps the part up to the joint and leads into
                                    // second, while soloSegment leads into the new piece.
                                    leftover = null;
                                    int index = 0;
                                    for(int i = 0; i < wallIntersected.WallSides[3].Segments.Count; i++)
                                    {
                                        WallSegment segment = wallIntersected.WallSides[3].Segments[i];
                                        if(currentWallEdgeOnIntersection.OnLineSegment(segment.p1, segment.p2, true))
                                        {
                                            leftover = segment;
                                            index = i+1;
                                            break;
                                        }
                                    }
                                    if(leftover != null)
                                    {
                                        WallSegment segmentBefore = leftover.Previous;
                                        WallSegment newSegment = new WallSegment(leftover);
                                        Connect(newSegment, leftover.Next);
                                        leftover.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        newSegment.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        wallIntersected.WallSides[3].Segments.Insert(index, newSegment);
                                        Connect(leftover, second);
                                        Connect(soloSegment, newSegment);
                                        Connect(segmentBefore, leftover);
                                        return true;
                                    }
                                }
                                break;
                            case IntersectionLocation.End:
                                // The joint is exactly on corner 2. For the Perpendiculared turn,
                                // side 1 is emptied, side 0's last segment leads into second
                                // (moved to start there), and soloSegment leads into side 2.
                                // Otherwise the general splice below runs.
                                if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[2]))
                                {
                                    if(currentDirection.NearEqual(intersectedDirection.Perpendiculared()))
                                    {
                                        first = GetSegment(wallIntersected, 0, false);
                                        check2 = GetSegment(wallIntersected, 2);
                                        if(first != null && check2 != null)
                                        {
                                            wallIntersected.WallSides[1].Segments.Clear();
                                            second.p1.CopyValuesFrom(first.p2);
                                            Connect(first, second);
                                            Connect(soloSegment, check2);
                                            return true;
                                        }
                                    }
                                    // General corner-2 case: side 1 ends at the joint and leads
                                    // into second, and soloSegment ends at the joint and leads
                                    // into side 2.
                                    check1 = GetSegment(wallIntersected, 1, false);
                                    check2 = GetSegment(wallIntersected, 2);
                                    if(check1 != null && check2 != null)
                                    {
                                        check1.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        check2.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        Connect(soloSegment, check2);
                                        Connect(check1, second);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.NearEqual(wallIntersected.TopViewEdgesIntersected[1]))
                                {
                                    first = GetSegment(wallIntersected, 0, false);
                                    check1 = GetSegment(wallIntersected, 1);
                                    if(first != null && check1!=null)
                                    {
                                        first.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        check1.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        soloSegment.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        second.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        Connect(soloSegment, check1);
                                        Connect(first, second);
                                        return true;
                                    }
                                }
                                else if(currentWallEdgeOnIntersection.OnLineSegment(wallIntersected.TopViewEdgesIntersected[1],
                                         wallIntersected.TopViewEdgesIntersected[2]))
                                {
                                    // The joint lies inside the end cap. Turned left, side 1
                                    // restarts at the dividing wall's side-0 run. Passing false
                                    // asks for side 0's last segment, the one that meets the end
                                    // cap.
                                    if(currentDirection.NearEqual(intersectedDirection.Perpendiculared()))
                                    {
                                        first = GetSegment(wallIntersected, 0, false);
                                        check1 = GetSegment(wallIntersected, 1);
                                        if(first != null && check1 != null)
                                        {
                                            // Points are copied from neighbouring segments instead
                                            // of the joint, so the moved ends line up with the
                                            // other wall's corners.
                                            check1.p1.CopyValuesFrom(soloSegment.p2);
                                            second.p1.CopyValuesFrom(first.p2);
                                            Connect(first, second);
                                            Connect(soloSegment, check1);
                                            return true;
                                        }
                                    }
                                    // Mirrored turn: side 1's first segment ends where second
                                    // begins, and soloSegment is extended to the start of the
                                    // intersected side 2.
                                    if(currentDirection.NearEqual(intersectedDirection.PerpendicularedRight()))
                                    {
                                        check1 = GetSegment(wallIntersected, 1);
                                        check2 = GetSegment(wallIntersected, 2);
                                        if(check1 != null && check2 != null)
                                        {
                                            check1.p2.CopyValuesFrom(second.p1);
                                            soloSegment.p2.CopyValuesFrom(check2.p1);
                                            Connect(check1, second);
                                            Connect(soloSegment, check2);
                                            return true;
                                        }
                                    }
                                    // Neither turn applied, so the side-1 segment holding the
                                    // joint is split. check1 keeps the part before the joint and
                                    // leads into second; the new piece after it receives
                                    // soloSegment.
                                    check1 = null;
                                    int index = 0;
                                    for(int i = 0; i < wallIntersected.WallSides[1].Segments.Count; i++)
                                    {
                                        WallSegment segment = wallIntersected.WallSides[1].Segments[i];
                                        if(currentWallEdgeOnIntersection.OnLineSegment(segment.p1, segment.p2, true))
                                        {
                                            check1 = segment;
                                            index= i+1;
                                            break;
                                        }
                                    }
                                    if(check1 != null)
                                    {
                                        WallSegment segmentBefore = check1.Previous;
                                        WallSegment newSegment = new WallSegment(check1);
                                        Connect(newSegment, check1.Next);
                                        check1.p2.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        newSegment.p1.CopyValuesFrom(currentWallEdgeOnIntersection);
                                        wallIntersected.WallSides[1].Segments.Insert(index, newSegment);
                                        Connect(check1, second);
                                        Connect(soloSegment, newSegment);
                                        Connect(segmentBefore, check1);
                                        return true;
                                    }
                                }
                                break;
                        }
                        break;
                }
            }

            // Reached when the current wall is not a dividing wall, no corner or cap case matched,
            // or a needed segment was null.
            return false;
        }

        /// <summary>
        /// Merges two walls that share a direction, where a corner of the current wall lies on a
        /// long face of the other. Each case checks which corner touches which face. It then makes
        /// sure the cap and face segments really touch the other wall and cross-links the chains,
        /// so each wall's cap flows into the other wall's face. Any failed check returns false
        /// before anything changes.
        /// </summary>
        private static bool RunParallel(BaseWall currentWall, IntersectionLocation currentIntersection, BaseWall wallIntersected, IntersectionLocation intersectionLocation)
        {
            // Equal or reversed directions both qualify, within Util.Epsilon. The end combinations
            // below pick the matching faces; for reversed walls, side 0 of one lies along side 2
            // of the other.
            if (!currentWall.Direction.NearEqual(wallIntersected.Direction, Util.Epsilon) && !currentWall.Direction.NearEqual(wallIntersected.Direction.Inverted(), Util.Epsilon)) return false;

            // The 1 and 2 suffixes do not mark a wall. In the first case, for instance, end1 and
            // beginning2 come from the current wall, while end2 and beginning1 come from the
            // intersected wall.
            WallSegment beginning1 = null, beginning2 = null, end1 = null, end2 = null;
            switch (currentIntersection)
            {
                case IntersectionLocation.Beginning:
                    switch (intersectionLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // The current wall's corner 0 lies on the intersected wall's side-0
                            // face from corner 0 to corner 1. For example, with that face from
                            // (0,0) to (10,0), a corner at (4,0) takes this branch.
                            if (currentWall.TopViewEdgesIntersected[0].OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false))
                            {
                                // Both beginning caps (the first side-3 segments) must end on the
                                // other wall's side-0 face, or the walls do not overlap as this
                                // case assumes.
                                end1 = GetSegment(currentWall, 3);
                                end2 = GetSegment(wallIntersected, 3);
                                if (end1 == null || end2 == null) return false;
                                if (!end1.p2.OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false)) return false;
                                if (!end2.p2.OnLineSegment(currentWall.TopViewEdgesIntersected[0], currentWall.TopViewEdgesIntersected[1], false)) return false;


                                // The side-0 segments that must hold the other wall's corner 0 are
                                // checked next. If either is missing, control falls to the break
                                // and false.
                                beginning2 = GetSegment(currentWall, 0);
                                beginning1 = GetSegment(wallIntersected, 0);
                                if (beginning2 != null && beginning1 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[0].OnLineSegment(beginning1.p1, beginning1.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[0].OnLineSegment(beginning2.p1, beginning2.p2, false)) return false;

                                    // Each side-0 segment is restarted where the other wall's cap
                                    // ends. Linking each cap to the other wall's side 0
                                    // cross-joins the two outlines at that face.
                                    beginning1.p1.CopyValuesFrom(end1.p2);
                                    beginning2.p1.CopyValuesFrom(end2.p2);
                                    Connect(end1, beginning1);
                                    Connect(end2, beginning2);
                                    return true;
                                }
                            }
                            else if (currentWall.TopViewEdgesIntersected[3].OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false))
                            {
                                end1 = GetSegment(currentWall, 3);
                                end2 = GetSegment(wallIntersected, 3);
                                if (end1 == null || end2 == null) return false;
                                if (!end1.p1.OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false)) return false;
                                if (!end2.p1.OnLineSegment(currentWall.TopViewEdgesIntersected[2], currentWall.TopViewEdgesIntersected[3], false)) return false;

                                // The last side-2 segments are used because their p2 ends at
                                // corner 3, next to the cap.
                                beginning2 = GetSegment(currentWall, 2, false);
                                beginning1 = GetSegment(wallIntersected, 2, false);
                                if (beginning2 != null && beginning1 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[3].OnLineSegment(beginning1.p1, beginning1.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[3].OnLineSegment(beginning2.p1, beginning2.p2, false)) return false;

                                    // Each side-2 segment is cut to end where the other wall's cap
                                    // starts, then linked into that cap.
                                    beginning1.p2.CopyValuesFrom(end1.p1);
                                    beginning2.p2.CopyValuesFrom(end2.p1);
                                    Connect(beginning2, end2);
                                    Connect(beginning1, end1);
                                    return true;
                                }
                            }
                            break;

                        // Reversed walls: the current beginning meets the intersected end, so the
                        // intersected end cap (side 1) and its side-2 face pair with the current
                        // cap and side-0 face.
                        case IntersectionLocation.End:
                            // The current wall's corner 0 lies on the intersected side-2 face from
                            // corner 2 to corner 3.
                            if (currentWall.TopViewEdgesIntersected[0].OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false))
                            {
                                end1 = GetSegment(currentWall, 3);
                                end2 = GetSegment(wallIntersected, 1);
                                if (end1 == null || end2 == null) return false;
                                if (!end1.p2.OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false)) return false;
                                if (!end2.p2.OnLineSegment(currentWall.TopViewEdgesIntersected[0], currentWall.TopViewEdgesIntersected[1], false)) return false;

                                // Beginning segments here are the first of the current side 0 and
                                // the first of the intersected side 2. Each must hold the other
                                // wall's matching corner before anything moves.
                                beginning2 = GetSegment(currentWall, 0);
                                beginning1 = GetSegment(wallIntersected, 2);
                                if (beginning2 != null && beginning1 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[0].OnLineSegment(beginning1.p1, beginning1.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[2].OnLineSegment(beginning2.p1, beginning2.p2, false)) return false;

                                    // Each face segment is restarted where the other wall's cap
                                    // ends, then linked after that cap.
                                    beginning2.p1.CopyValuesFrom(end2.p2);
                                    beginning1.p1.CopyValuesFrom(end1.p2);
                                    Connect(end1, beginning1);
                                    Connect(end2, beginning2);
                                    return true;
                                }
                            }
                            else if (currentWall.TopViewEdgesIntersected[3].OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false))
                            {
                                // The current wall's corner 3 lies on the intersected side-0 face.
                                // Both caps must start on the other wall's face, so p1 is tested
                                // on each.
                                end1 = GetSegment(currentWall, 3);
                                end2 = GetSegment(wallIntersected, 1);
                                if (end1 == null || end2 == null) return false;
                                if (!end1.p1.OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false)) return false;
                                if (!end2.p1.OnLineSegment(currentWall.TopViewEdgesIntersected[2], currentWall.TopViewEdgesIntersected[3], false)) return false;

                                // The last segments of the current side 2 and the intersected side
                                // 0 are cut to end where the other wall's cap starts, then linked
                                // into it.
                                beginning2 = GetSegment(currentWall, 2, false);
                                beginning1 = GetSegment(wallIntersected, 0, false);
                                if (beginning2 != null && beginning1 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[3].OnLineSegment(beginning1.p1, beginning1.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[1].OnLineSegment(beginning2.p1, beginning2.p2, false)) return false;

                                    beginning2.p2.CopyValuesFrom(end2.p1);
                                    beginning1.p2.CopyValuesFrom(end1.p1);
                                    Connect(beginning2, end2);
                                    Connect(beginning1, end1);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;

                case IntersectionLocation.End:
                    switch (intersectionLocation)
                    {
                        // The current end meets the intersected beginning: its corner 1 lies on
                        // the intersected side-2 face. The current end cap (side 1) and the
                        // intersected beginning cap (side 3) must start on the other wall's face.
                        case IntersectionLocation.Beginning:
                            if (currentWall.TopViewEdgesIntersected[1].OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false))
                            {
                                beginning1 = GetSegment(currentWall, 1);
                                end2 = GetSegment(wallIntersected, 3);
                                if (beginning1 == null || end2 == null) return false;
                                if (!beginning1.p1.OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false)) return false;
                                if (!end2.p1.OnLineSegment(currentWall.TopViewEdgesIntersected[0], currentWall.TopViewEdgesIntersected[1], false)) return false;

                                // The current side 0 and the intersected side 2 are taken at their
                                // last segments, the ones ending at the caps. Each must contain
                                // the other wall's corner.
                                beginning2 = GetSegment(currentWall, 0, false);
                                end1 = GetSegment(wallIntersected, 2, false);
                                if (beginning2 != null && end1 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[1].OnLineSegment(end1.p1, end1.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[3].OnLineSegment(beginning2.p1, beginning2.p2, false)) return false;

                                    // The current side 0 now ends at the start of the intersected
                                    // cap, and the intersected side 2 now ends at the start of the
                                    // current cap; each then leads into that cap.
                                    beginning2.p2.CopyValuesFrom(end2.p1);
                                    end1.p2.CopyValuesFrom(beginning1.p1);
                                    Connect(beginning2, end2);
                                    Connect(end1, beginning1);
                                    return true;
                                }
                            }
                            else if (currentWall.TopViewEdgesIntersected[2].OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false))
                            {
                                // The current wall's corner 2 lies on the intersected side-0 face.
                                // Here the caps must end on the other wall's face, so p2 is
                                // tested.
                                beginning1 = GetSegment(currentWall, 1);
                                end2 = GetSegment(wallIntersected, 3);
                                if (beginning1 == null || end2 == null) return false;
                                if (!beginning1.p2.OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false)) return false;
                                if (!end2.p2.OnLineSegment(currentWall.TopViewEdgesIntersected[2], currentWall.TopViewEdgesIntersected[3], false)) return false;

                                // First segments of the current side 2 and the intersected side 0
                                // are restarted where the other wall's cap ends, and each cap
                                // leads into them.
                                beginning2 = GetSegment(currentWall, 2);
                                end1 = GetSegment(wallIntersected, 0);
                                if (beginning2 != null && end1 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[2].OnLineSegment(end1.p1, end1.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[0].OnLineSegment(beginning2.p1, beginning2.p2, false)) return false;

                                    beginning2.p1.CopyValuesFrom(end2.p2);
                                    end1.p1.CopyValuesFrom(beginning1.p2);
                                    Connect(end2, beginning2);
                                    Connect(beginning1, end1);
                                    return true;
                                }
                            }
                            break;

                        case IntersectionLocation.End:
                            // Both ends meet: the current corner 1 lies on the intersected side-0
                            // face. Each wall's end cap (side 1) must start on the other wall's
                            // side-0 face.
                            if (currentWall.TopViewEdgesIntersected[1].OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false))
                            {
                                beginning1 = GetSegment(currentWall, 1);
                                beginning2 = GetSegment(wallIntersected, 1);
                                if (beginning1 == null || beginning2 == null) return false;
                                if (!beginning1.p1.OnLineSegment(wallIntersected.TopViewEdgesIntersected[0], wallIntersected.TopViewEdgesIntersected[1], false)) return false;
                                if (!beginning2.p1.OnLineSegment(currentWall.TopViewEdgesIntersected[0], currentWall.TopViewEdgesIntersected[1], false)) return false;

                                // The last side-0 segments of both walls must contain the other
                                // wall's corner 1. Each is then cut to end where the other wall's
                                // end cap starts.
                                end1 = GetSegment(currentWall, 0, false);
                                end2 = GetSegment(wallIntersected, 0, false);
                                if (end1 != null && end2 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[1].OnLineSegment(end2.p1, end2.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[1].OnLineSegment(end1.p1, end1.p2, false)) return false;

                                    // After these links, each wall's side 0 leads into the other
                                    // wall's end cap.
                                    end1.p2.CopyValuesFrom(beginning2.p1);
                                    end2.p2.CopyValuesFrom(beginning1.p1);
                                    Connect(end1, beginning2);
                                    Connect(end2, beginning1);
                                    return true;
                                }
                            }
                            else if (currentWall.TopViewEdgesIntersected[2].OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false))
                            {
                                // The current corner 2 lies on the intersected side-2 face. Each
                                // end cap must end on the other wall's side-2 face, so p2 is
                                // tested.
                                beginning1 = GetSegment(currentWall, 1);
                                beginning2 = GetSegment(wallIntersected, 1);
                                if (beginning1 == null || beginning2 == null) return false;
                                if (!beginning1.p2.OnLineSegment(wallIntersected.TopViewEdgesIntersected[2], wallIntersected.TopViewEdgesIntersected[3], false)) return false;
                                if (!beginning2.p2.OnLineSegment(currentWall.TopViewEdgesIntersected[2], currentWall.TopViewEdgesIntersected[3], false)) return false;

                                // The first side-2 segments of both walls are restarted where the
                                // other wall's end cap ends, and each cap leads into them.
                                end1 = GetSegment(currentWall, 2);
                                end2 = GetSegment(wallIntersected, 2);
                                if (end1 != null && end2 != null)
                                {
                                    if (!currentWall.TopViewEdgesIntersected[2].OnLineSegment(end2.p1, end2.p2, false)) return false;
                                    if (!wallIntersected.TopViewEdgesIntersected[2].OnLineSegment(end1.p1, end1.p2, false)) return false;

                                    end1.p1.CopyValuesFrom(beginning2.p2);
                                    end2.p1.CopyValuesFrom(beginning1.p2);
                                    Connect(beginning1, end2);
                                    Connect(beginning2, end1);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;
            }
            // No end combination matched, or a needed segment was null.
            return false;
        }
    }
}
