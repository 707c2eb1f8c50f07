/*
 * Joins two walls' top-view outlines where they meet by reshaping the segments of their sides in
 * place. Sides 0 and 2 hold the segments that get split, trimmed or extended to crossing points
 * found by Intersection2, while side 1 or 3 is emptied at an end that has been joined.
 * TryJoinWalls runs the join strategies in a fixed order and stops at the first one that succeeds.
 * The other routines join two wall ends, join where a corner lies on a side, or test how two
 * outlines touch through their TopViewEdgesIntersected corners. All routines are static and keep
 * no state between calls; every change lands on the walls and segment objects passed in.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyMath;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Joins one end of wall onto otherWall's sides 0 and 2. It finds the otherWall segment
        /// that holds the end point of wall's sideIndex side and cuts it there, then carries wall's
        /// oppositeSideIndex side to where it meets otherWall, splitting or extending otherWall's
        /// segments as needed. atStart picks the start point (p1 of the segment dml returns for
        /// true) or the end point (p2 of the segment returned for false). The method returns true
        /// once any otherWall segment held that end point, even if the opposite side found nothing
        /// to meet.
        /// </summary>
        private static Boolean JoinSideEndsToWall
        (
            BaseWall wall,
            BaseWall otherWall, 
            Int32 sideIndex, 
            Int32 oppositeSideIndex, 
            Boolean atStart
        )
        {
            // Set only when an end point is found inside an otherWall segment; it also decides
            // whether otherWall's lists are resorted at the end.
            Boolean changed;
            changed = false;
            var direction = new Vector2(wall.Direction);
            var otherDirection = new Vector2(otherWall.Direction);
            // Walls whose directions are equal or opposite, within dlz, never get a side-end join
            // because their sides have no single crossing point. The method returns here before
            // any segment is touched.
            if (direction.NearEqual(otherDirection, dlz) ||
                direction.NearEqual(otherDirection.Inverted(), dlz))
            {
                return false;
            }

            if (atStart)
            {
                // dml is asked for a segment on both the joined side and the opposite side, so
                // both need segments. If either side is empty, the method returns false with no
                // change.
                if ((wall.WallSides[sideIndex].Segments.Count <= 0) ||
                    (wall.WallSides[oppositeSideIndex].Segments.Count <= 0))
                {
                    return false;
                }

                WallSegment startSegment, oppositeSegment, otherSideSegment;
                // The tested point is startSegment.p1. The opposite side is followed from its
                // segment picked with false, and that segment's p2 is the point later moved to the
                // meeting point.
                startSegment = dml(wall, sideIndex, true);
                oppositeSegment = dml(wall, oppositeSideIndex, false);
                // Holds otherWall segments that split pieces replace. They are removed only after
                // the search loop below, which indexes the same list, has finished with the
                // current segment.
                var removedSegments = new WallSegmentList();
                // The step of 2 means only otherWall's sides 0 and 2 are visited; sides 1 and 3
                // are never searched here.
                for (Int32 otherSide = 0; otherSide < 4; otherSide += 2)
                {
                    for (Int32 segmentIndex = 0; segmentIndex < otherWall.WallSides[otherSide].Segments.Count; segmentIndex++)
                    {
                        // Cleared for each segment, so each removal pass drops only the segments
                        // replaced while handling this one.
                        removedSegments.Clear();
                        WallSegment segment;
                        segment = otherWall.WallSides[otherSide].Segments[segmentIndex];
                        // If LiesInsideSegment accepts startSegment.p1 on this segment, the
                        // segment is cut at that point into a head before it. If the opposite side
                        // crosses the same segment, a tail after the crossing is cut as well.
                        if (LiesInsideSegment(wall, otherWall, startSegment.p1, segment))
                        {
                            // headSegment keeps segment.p1 and ends at the start point. For
                            // example, segment (0,0)-(10,0) with start point (4,0) gives head
                            // (0,0)-(4,0). A head of near-zero length, which happens when the
                            // start point sits on segment.p1, is not added.
                            var headSegment = new WallSegment(segment);
                            headSegment.p2.CopyValuesFrom(startSegment.p1);
                            if (!Util.NearZero(headSegment.Length))
                            {
                                // segment.Previous is read while segment is still in the list;
                                // segment itself is removed only in the pass at the end.
                                dme(segment.Previous, headSegment);
                                otherWall.WallSides[otherSide].Segments.Add(headSegment);
                                dme(headSegment, startSegment);
                                // The original is queued here only when a head was added.
                                // Otherwise it may still be queued below, once the opposite side's
                                // crossing is found.
                                removedSegments.Add(segment);
                            }

                            // Set even for a zero-length head, so the caller sees success as soon
                            // as the start point lies on otherWall.
                            changed = true;
                            Boolean joined = false;
                            // First try: does the opposite side cross this same segment? A
                            // PointTouching or Intersect result means it does, and the segment is
                            // then split into a head and a tail on either side of the wall.
                            var result = Intersection2.IntersectionTwoLines(
                                oppositeSegment.p1, oppositeSegment.p2, segment.p1, segment.p2);
                            if (result.Hit)
                            {
                                if ((result.Type == Intersection2.LineIntersectionType.PointTouching) ||
                                    (result.Type == Intersection2.LineIntersectionType.Intersect))
                                {
                                    // tailSegment runs from the crossing to segment.p2. Continuing
                                    // the example, an opposite side crossing at (7,0) gives tail
                                    // (7,0)-(10,0), and the wall's own end spans (4,0)-(7,0).
                                    var tailSegment = new WallSegment(segment);
                                    tailSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                    if (!Util.NearZero(tailSegment.Length))
                                    {
                                        otherWall.WallSides[otherSide].Segments.Add(tailSegment);
                                    }

                                    dme(tailSegment, segment.Next);
                                    // The opposite side's p2 is moved onto the crossing, which
                                    // trims or extends it so the wall's end closes against
                                    // otherWall.
                                    oppositeSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                    dme(oppositeSegment, tailSegment);
                                    // Guards against queuing segment twice when the head branch
                                    // above has already queued it.
                                    if (!removedSegments.Contains(segment))
                                    {
                                        removedSegments.Add(segment);
                                    }

                                    // Once this start is joined, the wall's end side is emptied:
                                    // side 3 when joining side 0, side 1 when joining side 2. The
                                    // end branch below uses the reverse pairing. Any other
                                    // sideIndex clears nothing.
                                    if (sideIndex == 0)
                                    {
                                        wall.WallSides[3].Segments.Clear();
                                    }

                                    if (sideIndex == 2)
                                    {
                                        wall.WallSides[1].Segments.Clear();
                                    }

                                    // Makes the search loop below end before its first pass.
                                    joined = true;
                                }
                            }

                            // This fallback runs when the opposite side misses the segment that
                            // holds the start point. It looks through otherSide's segments for one
                            // the opposite side does cross, keeps the part from the crossing
                            // onward, and drops both that candidate and the original segment. The
                            // count is read on each pass because the head added above may have
                            // grown the list.
                            for (Int32 searchIndex = 0; !joined && searchIndex < otherWall.WallSides[otherSide].Segments.Count; searchIndex++)
                            {
                                WallSegment candidate;
                                candidate = otherWall.WallSides[otherSide].Segments[searchIndex];
                                result = Intersection2.IntersectionTwoLines(
                                    oppositeSegment.p1, oppositeSegment.p2, candidate.p1, candidate.p2);
                                if (result.Hit)
                                {
                                    if ((result.Type == Intersection2.LineIntersectionType.PointTouching) ||
                                        (result.Type == Intersection2.LineIntersectionType.Intersect))
                                    {
                                        // splitSegment keeps candidate.p2 and starts at the
                                        // crossing, so the part of candidate before the crossing
                                        // is not kept.
                                        var splitSegment = new WallSegment(candidate);
                                        splitSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                        // A zero-length split means the crossing sits on
                                        // candidate.p2, so the next candidate is tried instead.
                                        if (Util.NearZero(splitSegment.Length))
                                        {
                                            continue;
                                        }

                                        // candidate.Next is read before candidate is queued for
                                        // removal.
                                        dme(splitSegment, candidate.Next);
                                        otherWall.WallSides[otherSide].Segments.Add(splitSegment);
                                        // Both the original segment and the crossed candidate are
                                        // dropped; the head and splitSegment stand in for them.
                                        removedSegments.Add(segment);
                                        removedSegments.Add(candidate);
                                        oppositeSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                        // If moving p2 collapses the opposite side to near-zero
                                        // length, it is not linked, and the search goes on with
                                        // the next candidate.
                                        if (Util.NearZero(oppositeSegment.Length))
                                        {
                                            continue;
                                        }

                                        dme(oppositeSegment, splitSegment);
                                        if (sideIndex == 0)
                                        {
                                            wall.WallSides[3].Segments.Clear();
                                        }

                                        if (sideIndex == 2)
                                        {
                                            wall.WallSides[1].Segments.Clear();
                                        }

                                        // Setting searchIndex to Count ends the loop at the
                                        // continue, which has the same effect as a break here.
                                        searchIndex = otherWall.WallSides[otherSide].Segments.Count;
                                        continue;
                                    }
                                }

                                // When this candidate is not crossed at all, otherWall's far side
                                // is tried instead, and a LinesIntersect result is accepted there,
                                // as distinct from the Intersect and PointTouching types accepted
                                // above. For otherSide 0, that far side is side 2.
                                if (otherSide == 0)
                                {
                                    otherSideSegment = dml(otherWall, 2, true);
                                    result = Intersection2.IntersectionTwoLines(
                                        oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                    if (result.Hit)
                                    {
                                        if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                        {
                                            // Compares the unit direction of otherSideSegment with
                                            // the unit direction from its p1 to the crossing. The
                                            // crossing lies on that segment's line, so if the
                                            // directions differ, it lies behind p1 and p1 is
                                            // pulled back to it. For example, segment (0,0)-(4,0)
                                            // and crossing (-2,0) give (-1,0) against (1,0), so p1
                                            // becomes (-2,0).
                                            if (!otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                    result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                            {
                                                otherSideSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                oppositeSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                dme(oppositeSegment, otherSideSegment);
                                                if (sideIndex == 0)
                                                {
                                                    wall.WallSides[3].Segments.Clear();
                                                }

                                                if (sideIndex == 2)
                                                {
                                                    wall.WallSides[1].Segments.Clear();
                                                }

                                                // In this branch, extending side 2 backward at its
                                                // first segment empties otherWall's side 1.
                                                otherWall.WallSides[1].Segments.Clear();
                                                // Leaves the search loop; the removal pass below
                                                // still runs.
                                                break;
                                            }

                                            // If the directions matched, the crossing lies ahead
                                            // of the first segment's p1, so side 2's last segment
                                            // is tried. Its p2 moves out only for a crossing in
                                            // its forward direction; for example, last segment
                                            // (6,0)-(8,0) with crossing (10,0) becomes
                                            // (6,0)-(10,0).
                                            otherSideSegment = dml(otherWall, 2, false);
                                            result = Intersection2.IntersectionTwoLines(
                                                oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                            if (result.Hit)
                                            {
                                                if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                                {
                                                    if (otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                            result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                                    {
                                                        otherSideSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                        oppositeSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                        if (sideIndex == 0)
                                                        {
                                                            wall.WallSides[3].Segments.Clear();
                                                        }

                                                        if (sideIndex == 2)
                                                        {
                                                            wall.WallSides[1].Segments.Clear();
                                                        }

                                                        // Extending side 2 forward at its last segment
                                                        // empties otherWall's side 3.
                                                        otherWall.WallSides[3].Segments.Clear();
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                    }

                                    // Ends the search after the first candidate the opposite side
                                    // does not cross, whether or not the far-side attempt joined
                                    // anything. Later candidates are not examined.
                                    break;
                                }
                                else
                                {
                                    // Far-side attempt for otherSide 2. It starts with side 2's
                                    // first segment, as the branch above does, and in the backward
                                    // case empties otherWall's side 3 instead of side 1.
                                    otherSideSegment = dml(otherWall, 2, true);
                                    result = Intersection2.IntersectionTwoLines(
                                        oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                    if (result.Hit)
                                    {
                                        if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                        {
                                            if (!otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                    result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                            {
                                                otherSideSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                oppositeSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                dme(oppositeSegment, otherSideSegment);
                                                if (sideIndex == 0)
                                                {
                                                    wall.WallSides[3].Segments.Clear();
                                                }

                                                if (sideIndex == 2)
                                                {
                                                    wall.WallSides[1].Segments.Clear();
                                                }

                                                otherWall.WallSides[3].Segments.Clear();
                                                break;
                                            }

                                            // The forward attempt here uses side 0's last segment,
                                            // moves its p2 and empties otherWall's side 1.
                                            otherSideSegment = dml(otherWall, 0, false);
                                            result = Intersection2.IntersectionTwoLines(
                                                oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                            if (result.Hit)
                                            {
                                                if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                                {
                                                    if (otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                            result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                                    {
                                                        otherSideSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                        oppositeSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                        if (sideIndex == 0)
                                                        {
                                                            wall.WallSides[3].Segments.Clear();
                                                        }

                                                        if (sideIndex == 2)
                                                        {
                                                            wall.WallSides[1].Segments.Clear();
                                                        }

                                                        otherWall.WallSides[1].Segments.Clear();
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    // As above, the search stops after the first candidate that is
                                    // not crossed.
                                    break;
                                }
                            }

                            // Drops the replaced segments from otherSide only now that the
                            // searches that index that list are done.
                            for (Int32 removeIndex = 0; removeIndex < removedSegments.Count; removeIndex++)
                            {
                                otherWall.WallSides[otherSide].Segments.Remove(removedSegments[removeIndex]);
                            }
                        }
                    }
                }
            }
            else
            {
                // The end branch mirrors the start branch. endSegment.p2 is the point tested
                // against otherWall, the opposite side is taken at its segment picked with true,
                // and it is that segment's p1 that moves to the crossing.
                if ((wall.WallSides[sideIndex].Segments.Count <= 0) ||
                    (wall.WallSides[oppositeSideIndex].Segments.Count <= 0))
                {
                    return false;
                }

                WallSegment endSegment, oppositeSegment, otherSideSegment;
                endSegment = dml(wall, sideIndex, false);
                oppositeSegment = dml(wall, oppositeSideIndex, true);
                var removedSegments = new WallSegmentList();
                for (Int32 otherSide = 0; otherSide < 4; otherSide += 2)
                {
                    for (Int32 segmentIndex = 0; segmentIndex < otherWall.WallSides[otherSide].Segments.Count; segmentIndex++)
                    {
                        removedSegments.Clear();
                        WallSegment segment;
                        segment = otherWall.WallSides[otherSide].Segments[segmentIndex];
                        // If LiesInsideSegment accepts the end point on this segment, the part
                        // after it becomes a tail and the part before the opposite side's crossing
                        // becomes a head.
                        if (LiesInsideSegment(wall, otherWall, endSegment.p2, segment))
                        {
                            // tailSegment starts at the wall's end point and keeps segment.p2.
                            // With segment (0,0)-(10,0) and end point (6,0), it is (6,0)-(10,0);
                            // it is skipped if its length is near zero.
                            var tailSegment = new WallSegment(segment);
                            tailSegment.p1.CopyValuesFrom(endSegment.p2);
                            if (!Util.NearZero(tailSegment.Length))
                            {
                                // segment.Next is read before segment is queued for removal.
                                dme(tailSegment, segment.Next);
                                otherWall.WallSides[otherSide].Segments.Add(tailSegment);
                                removedSegments.Add(segment);
                                dme(endSegment, tailSegment);
                            }

                            changed = true;
                            Boolean joined = false;
                            // If the opposite side crosses the same segment, the part of segment
                            // before the crossing becomes headSegment, and the opposite side's p1
                            // moves to the crossing.
                            var result = Intersection2.IntersectionTwoLines(
                                oppositeSegment.p1, oppositeSegment.p2, segment.p1, segment.p2);
                            if (result.Hit)
                            {
                                if ((result.Type == Intersection2.LineIntersectionType.PointTouching) ||
                                    (result.Type == Intersection2.LineIntersectionType.Intersect))
                                {
                                    var headSegment = new WallSegment(segment);
                                    headSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                    if (!Util.NearZero(headSegment.Length))
                                    {
                                        dme(segment.Previous, headSegment);
                                        otherWall.WallSides[otherSide].Segments.Add(headSegment);
                                        dme(headSegment, oppositeSegment);
                                    }

                                    // Here segment is queued whether or not a head or tail was
                                    // added.
                                    removedSegments.Add(segment);
                                    oppositeSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                    // The cap pairing is the reverse of the start branch: side 1
                                    // is emptied for side 0, and side 3 for side 2.
                                    if (sideIndex == 0)
                                    {
                                        wall.WallSides[1].Segments.Clear();
                                    }

                                    if (sideIndex == 2)
                                    {
                                        wall.WallSides[3].Segments.Clear();
                                    }

                                    joined = true;
                                }
                            }

                            // Same fallback search as in the start branch, but splitSegment keeps
                            // candidate.p1 and ends at the crossing. A zero-length split is simply
                            // not added: candidate and segment are still queued, and the opposite
                            // side still moves.
                            for (Int32 searchIndex = 0; !joined && searchIndex < otherWall.WallSides[otherSide].Segments.Count; searchIndex++)
                            {
                                WallSegment candidate;
                                candidate = otherWall.WallSides[otherSide].Segments[searchIndex];
                                result = Intersection2.IntersectionTwoLines(
                                    oppositeSegment.p1, oppositeSegment.p2, candidate.p1, candidate.p2);
                                if (result.Hit)
                                {
                                    if ((result.Type == Intersection2.LineIntersectionType.PointTouching) ||
                                        (result.Type == Intersection2.LineIntersectionType.Intersect))
                                    {
                                        var splitSegment = new WallSegment(candidate);
                                        splitSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                        if (!Util.NearZero(splitSegment.Length))
                                        {
                                            // candidate.Previous is read while candidate is still
                                            // in the list.
                                            dme(candidate.Previous, splitSegment);
                                            otherWall.WallSides[otherSide].Segments.Add(splitSegment);
                                            dme(splitSegment, oppositeSegment);
                                        }

                                        removedSegments.Add(segment);
                                        removedSegments.Add(candidate);
                                        oppositeSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                        if (sideIndex == 0)
                                        {
                                            wall.WallSides[1].Segments.Clear();
                                        }

                                        if (sideIndex == 2)
                                        {
                                            wall.WallSides[3].Segments.Clear();
                                        }

                                        // Ends the loop at the continue.
                                        searchIndex = otherWall.WallSides[otherSide].Segments.Count;
                                        continue;
                                    }
                                }

                                // Far-side attempts for otherSide 0 in the end branch. A backward
                                // crossing moves p1 of side 2's first segment and empties
                                // otherWall's side 1. A forward crossing moves p2 of side 2's last
                                // segment, links it to the opposite side and empties side 3.
                                if (otherSide == 0)
                                {
                                    otherSideSegment = dml(otherWall, 2, true);
                                    result = Intersection2.IntersectionTwoLines(
                                        oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                    if (result.Hit)
                                    {
                                        if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                        {
                                            if (!otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                    result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                            {
                                                otherSideSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                oppositeSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                if (sideIndex == 0)
                                                {
                                                    wall.WallSides[1].Segments.Clear();
                                                }

                                                if (sideIndex == 2)
                                                {
                                                    wall.WallSides[3].Segments.Clear();
                                                }

                                                otherWall.WallSides[1].Segments.Clear();
                                                break;
                                            }

                                            otherSideSegment = dml(otherWall, 2, false);
                                            result = Intersection2.IntersectionTwoLines(
                                                oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                            if (result.Hit)
                                            {
                                                if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                                {
                                                    if (otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                            result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                                    {
                                                        otherSideSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                        oppositeSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                        dme(otherSideSegment, oppositeSegment);
                                                        if (sideIndex == 0)
                                                        {
                                                            wall.WallSides[1].Segments.Clear();
                                                        }

                                                        if (sideIndex == 2)
                                                        {
                                                            wall.WallSides[3].Segments.Clear();
                                                        }

                                                        otherWall.WallSides[3].Segments.Clear();
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    // As in the start branch, the search stops after the first
                                    // candidate that is not crossed.
                                    break;
                                }
                                else
                                {
                                    // For otherSide 2, the far side examined is side 0. A backward
                                    // crossing moves p1 of its first segment and empties
                                    // otherWall's side 3; a forward crossing moves p2 of its last
                                    // segment and empties side 1.
                                    otherSideSegment = dml(otherWall, 0, true);
                                    result = Intersection2.IntersectionTwoLines(
                                        oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                    if (result.Hit)
                                    {
                                        if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                        {
                                            if (!otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                    result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                            {
                                                otherSideSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                oppositeSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                if (sideIndex == 0)
                                                {
                                                    wall.WallSides[1].Segments.Clear();
                                                }

                                                if (sideIndex == 2)
                                                {
                                                    wall.WallSides[3].Segments.Clear();
                                                }

                                                otherWall.WallSides[3].Segments.Clear();
                                                break;
                                            }

                                            otherSideSegment = dml(otherWall, 0, false);
                                            result = Intersection2.IntersectionTwoLines(
                                                oppositeSegment.p1, oppositeSegment.p2, otherSideSegment.p1, otherSideSegment.p2);
                                            if (result.Hit)
                                            {
                                                if (result.Type == Intersection2.LineIntersectionType.LinesIntersect)
                                                {
                                                    if (otherSideSegment.p2.SubtractNormalized(otherSideSegment.p1).NearEqual(
                                                            result.IntersectionPoint.SubtractNormalized(otherSideSegment.p1), dlz))
                                                    {
                                                        otherSideSegment.p2.CopyValuesFrom(result.IntersectionPoint);
                                                        oppositeSegment.p1.CopyValuesFrom(result.IntersectionPoint);
                                                        dme(otherSideSegment, oppositeSegment);
                                                        if (sideIndex == 0)
                                                        {
                                                            wall.WallSides[1].Segments.Clear();
                                                        }

                                                        if (sideIndex == 2)
                                                        {
                                                            wall.WallSides[3].Segments.Clear();
                                                        }

                                                        otherWall.WallSides[1].Segments.Clear();
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    break;
                                }
                            }

                            // Same deferred removal as in the start branch.
                            for (Int32 removeIndex = 0; removeIndex < removedSegments.Count; removeIndex++)
                            {
                                otherWall.WallSides[otherSide].Segments.Remove(removedSegments[removeIndex]);
                            }
                        }
                    }
                }
            }

            // New pieces were appended at the end of otherWall's lists, so all four of its sides
            // are resorted with WallSegmentComparer to restore that comparer's order. Nothing is
            // added to the wall's own lists, so they are not sorted.
            if (changed)
            {
                for (Int32 side = 0; side < 4; side++)
                {
                    otherWall.WallSides[side].Segments.Sort(new WallSegmentComparer());
                }
            }

            return changed;
        }

        /// <summary>
        /// Tries the join strategies in a fixed order and stops at the first that succeeds. First
        /// `JoinSidesAtTJunction` is tried for each side and end, then the side end joins. The order decides which
        /// join wins when more than one could apply.
        /// </summary>
        private static Boolean TryJoinWalls(BaseWall wall, BaseWall otherWall)
        {
            if (JoinSidesAtTJunction(wall, otherWall, 0, 2, true))
            {
                return true;
            }

            if (JoinSidesAtTJunction(wall, otherWall, 2, 0, true))
            {
                return true;
            }

            if (JoinSidesAtTJunction(wall, otherWall, 0, 2, false))
            {
                return true;
            }

            if (JoinSidesAtTJunction(wall, otherWall, 2, 0, false))
            {
                return true;
            }

            // Each side-end call names the side whose end point is tested, then the opposite side
            // carried over. Sides 0 and 2 are tried in both roles, with start before end.
            if (JoinSideEndsToWall(wall, otherWall, 0, 2, true))
            {
                return true;
            }

            if (JoinSideEndsToWall(wall, otherWall, 2, 0, true))
            {
                return true;
            }

            if (JoinSideEndsToWall(wall, otherWall, 0, 2, false))
            {
                return true;
            }

            if (JoinSideEndsToWall(wall, otherWall, 2, 0, false))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Joins an end of wall to an end of otherWall by cutting both pairs of sides at their
        /// crossings. location and otherLocation pick corners 0 and 3 for Beginning and corners 1
        /// and 2 for End. Both of the wall's end corners must lie inside otherWall's outline, and
        /// at least one of otherWall's end corners inside the wall's outline; otherwise the method
        /// returns false with no change.
        /// </summary>
        private static Boolean JoinWallEnds
        (
            BaseWall wall, 
            IntersectionLocation location,
            BaseWall otherWall,
            IntersectionLocation otherLocation
        )
        {
            WallSegment wallFirstSide, wallSecondSide, otherFirstSide, otherSecondSide;
            wallFirstSide = null;
            wallSecondSide = null;
            otherFirstSide = null;
            otherSecondSide = null;
            Intersection2.LineIntersectionResult firstResult, secondResult;
            // Any location other than Beginning or End falls through to false.
            switch (location)
            {
                case IntersectionLocation.Beginning:
                    // If either of the wall's beginning corners lies outside otherWall, this end
                    // does not reach into otherWall and nothing is joined.
                    if (!otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0]) ||
                        !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3]))
                    {
                        return false;
                    }

                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // Only one of otherWall's end corners needs to be inside the wall, so
                            // an end that overlaps only partly still joins.
                            if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]) ||
                                wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3]))
                            {
                                // With both walls at their beginnings, side 0 of each meets side 2
                                // of the other. Each pair is cut at its crossing, and side 3 of
                                // both walls is emptied.
                                wallFirstSide = dml(wall, 0, true);
                                wallSecondSide = dml(wall, 2, false);
                                otherFirstSide = dml(otherWall, 0, true);
                                otherSecondSide = dml(otherWall, 2, false);
                                firstResult = Intersection2.IntersectionTwoLines(
                                    wallFirstSide.p1, wallFirstSide.p2, otherSecondSide.p1, otherSecondSide.p2);
                                // The same crossing is written into both segments, so the two
                                // outlines share that point.
                                wallFirstSide.p1.CopyValuesFrom(firstResult.IntersectionPoint);
                                otherSecondSide.p2.CopyValuesFrom(firstResult.IntersectionPoint);
                                dme(otherSecondSide, wallFirstSide);
                                secondResult = Intersection2.IntersectionTwoLines(
                                    wallSecondSide.p1, wallSecondSide.p2, otherFirstSide.p1, otherFirstSide.p2);
                                wallSecondSide.p2.CopyValuesFrom(secondResult.IntersectionPoint);
                                otherFirstSide.p1.CopyValuesFrom(secondResult.IntersectionPoint);
                                dme(otherFirstSide, wallSecondSide);
                                wall.WallSides[3].Segments.Clear();
                                otherWall.WallSides[3].Segments.Clear();
                                return true;
                            }
                            break;
                        // Beginning against End: like-numbered sides meet (0 with 0, 2 with 2).
                        // The wall's side 3 and otherWall's side 1 are emptied.
                        case IntersectionLocation.End:
                            if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1]) ||
                                wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2]))
                            {
                                wallFirstSide = dml(wall, 0, true);
                                wallSecondSide = dml(wall, 2, false);
                                otherFirstSide = dml(otherWall, 0, false);
                                otherSecondSide = dml(otherWall, 2, true);
                                firstResult = Intersection2.IntersectionTwoLines(
                                    wallFirstSide.p1, wallFirstSide.p2, otherFirstSide.p1, otherFirstSide.p2);
                                wallFirstSide.p1.CopyValuesFrom(firstResult.IntersectionPoint);
                                otherFirstSide.p2.CopyValuesFrom(firstResult.IntersectionPoint);
                                dme(otherFirstSide, wallFirstSide);
                                secondResult = Intersection2.IntersectionTwoLines(
                                    wallSecondSide.p1, wallSecondSide.p2, otherSecondSide.p1, otherSecondSide.p2);
                                wallSecondSide.p2.CopyValuesFrom(secondResult.IntersectionPoint);
                                otherSecondSide.p1.CopyValuesFrom(secondResult.IntersectionPoint);
                                dme(wallSecondSide, otherSecondSide);
                                wall.WallSides[3].Segments.Clear();
                                otherWall.WallSides[1].Segments.Clear();
                                return true;
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    // For the wall's End, both corners 1 and 2 must lie inside otherWall.
                    if (!otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1]) ||
                        !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2]))
                    {
                        return false;
                    }

                    switch (otherLocation)
                    {
                        // End against Beginning: like-numbered sides meet again. The wall's side 1
                        // and otherWall's side 3 are emptied.
                        case IntersectionLocation.Beginning:
                            if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]) ||
                                wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3]))
                            {
                                wallFirstSide = dml(wall, 0, false);
                                wallSecondSide = dml(wall, 2, true);
                                otherFirstSide = dml(otherWall, 0, true);
                                otherSecondSide = dml(otherWall, 2, false);
                                firstResult = Intersection2.IntersectionTwoLines(
                                    wallSecondSide.p1, wallSecondSide.p2, otherSecondSide.p1, otherSecondSide.p2);
                                wallSecondSide.p1.CopyValuesFrom(firstResult.IntersectionPoint);
                                otherSecondSide.p2.CopyValuesFrom(firstResult.IntersectionPoint);
                                dme(otherSecondSide, wallSecondSide);
                                secondResult = Intersection2.IntersectionTwoLines(
                                    wallFirstSide.p1, wallFirstSide.p2, otherFirstSide.p1, otherFirstSide.p2);
                                wallFirstSide.p2.CopyValuesFrom(secondResult.IntersectionPoint);
                                otherFirstSide.p1.CopyValuesFrom(secondResult.IntersectionPoint);
                                dme(wallFirstSide, otherFirstSide);
                                wall.WallSides[1].Segments.Clear();
                                otherWall.WallSides[3].Segments.Clear();
                                return true;
                            }
                            break;
                        // End against End: side 0 of each wall meets side 2 of the other, and side
                        // 1 of both walls is emptied.
                        case IntersectionLocation.End:
                            if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1]) ||
                                wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2]))
                            {
                                wallFirstSide = dml(wall, 0, false);
                                wallSecondSide = dml(wall, 2, true);
                                otherFirstSide = dml(otherWall, 0, false);
                                otherSecondSide = dml(otherWall, 2, true);
                                firstResult = Intersection2.IntersectionTwoLines(
                                    wallSecondSide.p1, wallSecondSide.p2, otherFirstSide.p1, otherFirstSide.p2);
                                wallSecondSide.p1.CopyValuesFrom(firstResult.IntersectionPoint);
                                otherFirstSide.p2.CopyValuesFrom(firstResult.IntersectionPoint);
                                dme(otherFirstSide, wallSecondSide);
                                secondResult = Intersection2.IntersectionTwoLines(
                                    wallFirstSide.p1, wallFirstSide.p2, otherSecondSide.p1, otherSecondSide.p2);
                                wallFirstSide.p2.CopyValuesFrom(secondResult.IntersectionPoint);
                                otherSecondSide.p1.CopyValuesFrom(secondResult.IntersectionPoint);
                                dme(wallFirstSide, otherSecondSide);
                                wall.WallSides[1].Segments.Clear();
                                otherWall.WallSides[1].Segments.Clear();
                                return true;
                            }
                            break;
                    }
                    break;
            }
            // Reached when neither of otherWall's end corners lies inside the wall, or the
            // location is not handled; nothing has been changed.
            return false;
        }

        /// <summary>
        /// Finds a corner of otherWall's outline that lies on one of the wall's sides. Each
        /// non-empty side is treated as the straight chord from p1 of the segment dml returns for
        /// true to p2 of the one it returns for false, and otherWall's four corners are tested
        /// against that chord. Sides are tried 0 to 3 and corners 0 to 3, and the first hit wins.
        /// If nothing hits, both outs stay -1.
        /// </summary>
        private static Boolean FindCornerOnSide
        (
            BaseWall wall,
            BaseWall otherWall, 
            out Int32 sideIndex, 
            out Int32 cornerIndex)
        {
            sideIndex = -1;
            cornerIndex = -1;
            for (Int32 side = 0; side < 4; side++)
            {
                // Empty sides are skipped so dml is only called on sides that have segments.
                if (wall.WallSides[side].Segments.Count > 0)
                {
                    WallSegment first, last;
                    first = dml(wall, side, true);
                    last = dml(wall, side, false);
                    for (Int32 corner = 0; corner < 4; corner++)
                    {
                        if (otherWall.TopViewEdgesIntersected.Points[corner].OnLineSegment(first.p1, last.p2))
                        {
                            sideIndex = side;
                            cornerIndex = corner;
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Joins two walls where a corner of one lies on side 1 or 3 of the other. It first looks
        /// for otherWall's corner on a side of wall, then swaps the roles. The side found decides
        /// which segments of that wall are joined and which side is emptied, and the corner index
        /// does the same for the wall that owns the corner. One pair of segments is then cut at its
        /// crossing, and dmd is called with otherWall and changedObjects before the method returns
        /// true.
        /// </summary>
        private static Boolean JoinAtCornerOnSide
        (
            BaseWall wall, 
            BaseWall otherWall, 
            BaseObjectCollList changedObjects)
        {
            WallSegment wallFirstSide, wallSecondSide, otherFirstSide, otherSecondSide;
            wallFirstSide = null;
            wallSecondSide = null;
            otherFirstSide = null;
            otherSecondSide = null;
            if (FindCornerOnSide(wall, otherWall, out Int32 sideIndex, out Int32 cornerIndex))
            {
                // Only sides 1 and 3 are handled. A corner found on side 0 or 2 leaves the wall's
                // segments null, so the null checks below skip both joins for this direction.
                switch (sideIndex)
                {
                    case 1:
                        wallFirstSide = dml(wall, 0, false);
                        wallSecondSide = dml(wall, 2, true);
                        wall.WallSides[1].Segments.Clear();
                        break;
                    case 3:
                        wallFirstSide = dml(wall, 0, true);
                        wallSecondSide = dml(wall, 2, false);
                        wall.WallSides[3].Segments.Clear();
                        break;
                }

                // Corners 0 and 3 take side 0's first segment and side 2's last, and empty side 3.
                // Corners 1 and 2 take side 2's first segment and side 0's last, and empty side 1.
                switch (cornerIndex)
                {
                    case 0:
                        otherFirstSide = dml(otherWall, 0, true);
                        otherSecondSide = dml(otherWall, 2, false);
                        otherWall.WallSides[3].Segments.Clear();
                        break;
                    case 1:
                        otherFirstSide = dml(otherWall, 2, true);
                        otherSecondSide = dml(otherWall, 0, false);
                        otherWall.WallSides[1].Segments.Clear();
                        break;
                    case 2:
                        otherFirstSide = dml(otherWall, 2, true);
                        otherSecondSide = dml(otherWall, 0, false);
                        otherWall.WallSides[1].Segments.Clear();
                        break;
                    case 3:
                        otherFirstSide = dml(otherWall, 0, true);
                        otherSecondSide = dml(otherWall, 2, false);
                        otherWall.WallSides[3].Segments.Clear();
                        break;
                }

                // The first pair is tried first: wallFirstSide's p2 and otherFirstSide's p1 both
                // move to the crossing, so the two meet at one point.
                if (wallFirstSide != null && otherFirstSide != null)
                {
                    Intersection2.LineIntersectionResult result;
                    result = Intersection2.IntersectionTwoLines(
                        wallFirstSide.p1, wallFirstSide.p2, otherFirstSide.p1, otherFirstSide.p2);
                    if (result.Hit)
                    {
                        wallFirstSide.p2.CopyValuesFrom(result.IntersectionPoint);
                        otherFirstSide.p1.CopyValuesFrom(result.IntersectionPoint);
                        dme(wallFirstSide, otherFirstSide);
                        dmd(otherWall, changedObjects);
                        return true;
                    }
                }

                // The second pair is tried only when the first pair gives no hit. Here
                // otherSecondSide's p2 and wallSecondSide's p1 move to the crossing.
                if (wallSecondSide != null && otherSecondSide != null)
                {
                    Intersection2.LineIntersectionResult secondResult;
                    secondResult = Intersection2.IntersectionTwoLines(
                        otherSecondSide.p1, otherSecondSide.p2, wallSecondSide.p1, wallSecondSide.p2);
                    if (secondResult.Hit)
                    {
                        otherSecondSide.p2.CopyValuesFrom(secondResult.IntersectionPoint);
                        wallSecondSide.p1.CopyValuesFrom(secondResult.IntersectionPoint);
                        dme(otherSecondSide, wallSecondSide);
                        dmd(otherWall, changedObjects);
                        return true;
                    }
                }
            }

            // The same search with the roles swapped: a corner of wall lying on otherWall's side 1
            // or 3. The locals keep their names, so here wallFirstSide and wallSecondSide come
            // from otherWall, and otherFirstSide and otherSecondSide come from wall.
            if (FindCornerOnSide(otherWall, wall, out sideIndex, out cornerIndex))
            {
                switch (sideIndex)
                {
                    case 1:
                        wallFirstSide = dml(otherWall, 0, false);
                        wallSecondSide = dml(otherWall, 2, true);
                        otherWall.WallSides[1].Segments.Clear();
                        break;
                    case 3:
                        wallFirstSide = dml(otherWall, 0, true);
                        wallSecondSide = dml(otherWall, 2, false);
                        otherWall.WallSides[3].Segments.Clear();
                        break;
                }

                switch (cornerIndex)
                {
                    case 0:
                        otherFirstSide = dml(wall, 0, true);
                        otherSecondSide = dml(wall, 2, false);
                        wall.WallSides[3].Segments.Clear();
                        break;
                    case 1:
                        otherFirstSide = dml(wall, 2, true);
                        otherSecondSide = dml(wall, 0, false);
                        wall.WallSides[1].Segments.Clear();
                        break;
                    case 2:
                        otherFirstSide = dml(wall, 2, true);
                        otherSecondSide = dml(wall, 0, false);
                        wall.WallSides[1].Segments.Clear();
                        break;
                    case 3:
                        otherFirstSide = dml(wall, 0, true);
                        otherSecondSide = dml(wall, 2, false);
                        wall.WallSides[3].Segments.Clear();
                        break;
                }

                if (wallFirstSide != null && otherFirstSide != null)
                {
                    Intersection2.LineIntersectionResult result;
                    result = Intersection2.IntersectionTwoLines(
                        wallFirstSide.p1, wallFirstSide.p2, otherFirstSide.p1, otherFirstSide.p2);
                    if (result.Hit)
                    {
                        wallFirstSide.p2.CopyValuesFrom(result.IntersectionPoint);
                        otherFirstSide.p1.CopyValuesFrom(result.IntersectionPoint);
                        dme(wallFirstSide, otherFirstSide);
                        // dmd is still called with otherWall, as in the first direction.
                        dmd(otherWall, changedObjects);
                        return true;
                    }
                }

                if (wallFirstSide != null && otherFirstSide != null)
                {
                    Intersection2.LineIntersectionResult secondResult;
                    secondResult = Intersection2.IntersectionTwoLines(
                        otherSecondSide.p1, otherSecondSide.p2, wallSecondSide.p1, wallSecondSide.p2);
                    if (secondResult.Hit)
                    {
                        otherSecondSide.p2.CopyValuesFrom(secondResult.IntersectionPoint);
                        wallSecondSide.p1.CopyValuesFrom(secondResult.IntersectionPoint);
                        dme(otherSecondSide, wallSecondSide);
                        dmd(otherWall, changedObjects);
                        return true;
                    }
                }
            }

            // Returns false when neither wall has a corner on the other's side, or when none of
            // the tried segment pairs hits.
            return false;
        }

        /// <summary>
        /// Tests whether any of the four edges of one outline crosses any of the four edges of the
        /// other, 16 pairs in all. Each edge runs from a corner to the next. Only the Intersect
        /// result type counts; PointTouching and the other types do not. With includeSharedCorners
        /// false, an edge pair is skipped when any endpoint of one edge is NearEqual to an endpoint
        /// of the other, so walls are not reported as crossing at a corner they share.
        /// </summary>
        private static Boolean OutlinesCross
        (
            BaseWall wall,
            BaseWall otherWall,
            Boolean includeSharedCorners)
        {
            Intersection2.LineIntersectionResult result;
            for (Int32 corner = 0; corner < 4; corner++)
            {
                // Wraps the last corner round to the first, so the edges are 0-1, 1-2, 2-3 and
                // 3-0.
                Int32 nextCorner = corner + 1;
                if (nextCorner == 4)
                {
                    nextCorner = 0;
                }

                for (Int32 otherCorner = 0; otherCorner < 4; otherCorner++)
                {
                    Int32 otherNextCorner = otherCorner + 1;
                    if (otherNextCorner == 4)
                    {
                        otherNextCorner = 0;
                    }

                    // With includeSharedCorners true, every pair is tested. With false, all four
                    // endpoint combinations must differ before the intersection is computed.
                    if ((includeSharedCorners) ||
                        (!wall.TopViewEdgesIntersected[corner].NearEqual(otherWall.TopViewEdgesIntersected[otherCorner])
                            && !wall.TopViewEdgesIntersected[nextCorner].NearEqual(otherWall.TopViewEdgesIntersected[otherCorner])
                            && !wall.TopViewEdgesIntersected[corner].NearEqual(otherWall.TopViewEdgesIntersected[otherNextCorner])
                            && !wall.TopViewEdgesIntersected[nextCorner].NearEqual(otherWall.TopViewEdgesIntersected[otherNextCorner])))
                    {
                        result = Intersection2.IntersectionTwoLines(
                            wall.TopViewEdgesIntersected[corner], wall.TopViewEdgesIntersected[nextCorner], 
                            otherWall.TopViewEdgesIntersected[otherCorner], otherWall.TopViewEdgesIntersected[otherNextCorner]);
                        if (result.Hit)
                        {
                            if (result.Type == Intersection2.LineIntersectionType.Intersect)
                            {
                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Counts NearEqual corner pairs between the two outlines over all 16 combinations. It
        /// returns true only when exactly one pair is shared and OutlinesCross, ignoring edges at
        /// shared corners, equals outlinesCross. Passing false therefore selects walls that touch
        /// only at that corner, and passing true selects walls whose outlines also cross elsewhere.
        /// The outs hold the last matching pair, so they can be set even when the result is false,
        /// for example with two shared corners; with no shared corner they stay -1.
        /// </summary>
        private static Boolean SharesSingleCorner
        (
            BaseWall wall,
            BaseWall otherWall, 
            out Int32 wallCorner, 
            out Int32 otherCorner,
            Boolean outlinesCross)
        {
            Boolean result;
            result = false;
            wallCorner = -1;
            otherCorner = -1;
            Int32 sharedCount;
            sharedCount = 0;
            for (Int32 corner = 0; corner < 4; corner++)
            {
                for (Int32 otherIndex = 0; otherIndex < 4; otherIndex++)
                {
                    if (wall.TopViewEdgesIntersected[corner].NearEqual(otherWall.TopViewEdgesIntersected[otherIndex]))
                    {
                        wallCorner = corner;
                        otherCorner = otherIndex;
                        sharedCount++;
                    }
                }
            }

            // Zero, two or more shared corners give false without calling OutlinesCross.
            if (sharedCount == 1)
            {
                // OutlinesCross is called with false so the edges that meet at the shared corner
                // do not count as crossing there.
                result = OutlinesCross(wall, otherWall, false) == outlinesCross;
            }

            return result;
        }

        /// <summary>
        /// Maps a corner index of each wall to a segment of side 0 or 2 and a start flag. Corner 0
        /// gives side 2's segment picked with false, corner 1 side 2's picked with true, corner 2
        /// side 0's picked with false, and corner 3 side 0's picked with true. Each flag is true
        /// exactly when dml was called with true. An index outside 0 to 3, such as the -1 that
        /// SharesSingleCorner leaves when it fails, gives a null segment and false.
        /// </summary>
        private static void GetCornerSegments
        (
            BaseWall wall,
            BaseWall otherWall,
            Int32 wallCorner,
            Int32 otherCorner,
            out WallSegment wallSegment, 
            out WallSegment otherSegment,
            out Boolean wallAtStart,
            out Boolean otherAtStart
        )
        {
            wallSegment = null;
            otherSegment = null;
            wallAtStart = false;
            otherAtStart = false;
            switch (wallCorner)
            {
                case 0:
                    wallAtStart = false;
                    wallSegment = dml(wall, 2, false);
                    break;
                case 1:
                    wallAtStart = true;
                    wallSegment = dml(wall, 2, true);
                    break;
                case 2:
                    wallAtStart = false;
                    wallSegment = dml(wall, 0, false);
                    break;
                case 3:
                    wallAtStart = true;
                    wallSegment = dml(wall, 0, true);
                    break;
            }
            switch (otherCorner)
            {
                // default returns early with otherSegment still null and otherAtStart false. The
                // wall switch above has no default but leaves the same null and false for an index
                // it does not handle.
                default:
                    return;
                case 0:
                    otherAtStart = false;
                    otherSegment = dml(otherWall, 2, false);
                    return;
                case 1:
                    otherAtStart = true;
                    otherSegment = dml(otherWall, 2, true);
                    return;
                case 2:
                    otherAtStart = false;
                    otherSegment = dml(otherWall, 0, false);
                    return;
                case 3:
                    otherAtStart = true;
                    otherSegment = dml(otherWall, 0, true);
                    return;
            }
        }
    }
}
