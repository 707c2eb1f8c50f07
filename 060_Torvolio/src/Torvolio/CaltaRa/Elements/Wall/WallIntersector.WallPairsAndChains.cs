/*
 * Trims and splits the side segments of wall outlines where walls meet, either one pair at a time
 * or along a run of walls. IntersectWallPair is given where each wall touches the other
 * (Beginning, End or Between). It edits the segment lists in WallSides of both walls in place and
 * reports whether the joint was handled. IntersectWallChain walks from a start wall through
 * neighbours chosen by dpo and feeds each consecutive pair to IntersectWallPair, while
 * IntersectCrossingWalls handles walls that cross one wall. The remaining helpers pick which pair
 * to join first, classify a touch location and test fixed-joint links between walls.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Indexes of the four wall sides: Bottom (side 0) and Top (side 2) are the long sides,
        /// Right (side 1) is the end cap and Left (side 3) the cap at the beginning.
        /// </summary>
        private enum tagWallLocation
        {
            /// <summary>
            /// Values are cast to int and used directly as indexes into WallSides, so renumbering
            /// them changes which side each branch edits.
            /// </summary>
            Bottom = 0,
            Right = 1,
            Top = 2,
            Left = 3
        }

        #region Private Methods

        /// <summary>
        /// Joins wall to other, given where each touches the other. trimBetween and checkBetween
        /// matter only when exactly one location is Between: checkBetween selects the short
        /// trimming path, and trimBetween false makes that path return true with nothing changed.
        /// Returns false when no segment to join was found on either wall, or when dmn finds no
        /// point in either mode. Otherwise it returns true, including the parallel case and the
        /// case where both are Between.
        /// </summary>
        private static bool IntersectWallPair(BaseWall wall, BaseWall other, IntersectionLocation wallLocation, IntersectionLocation otherLocation, bool trimBetween, bool checkBetween)
        {
            // Both locals are reused: the trimming path uses them as scratch for a neighbouring
            // pair, and the geometric path uses them as the two segments finally joined.
            WallSegment wallSegment = null, otherSegment = null;

            // Exactly one of the two locations must be Between; two Between locations, or none,
            // fall through to the geometric path below. Example: Beginning with Between enters
            // here, Between with Between does not.
            if (checkBetween && ((wallLocation == IntersectionLocation.Between) && (otherLocation != IntersectionLocation.Between)
                    || (otherLocation == IntersectionLocation.Between) && (wallLocation != IntersectionLocation.Between)))
            {
                if (!trimBetween)
                    return true;

                // dpm runs in both directions before the cleanup, and the cleanup then works on
                // the segment lists as dpm left them.
                dpm(wall, other);
                dpm(other, wall);

                // Only the wall that is not Between is cleaned up: wall when other is Between,
                // otherwise other.
                if (otherLocation == IntersectionLocation.Between)
                {
                    switch (wallLocation)
                    {
                        case IntersectionLocation.Beginning:

                            // At Beginning, the Top side's last segment is dropped when its p1
                            // coincides, within NearEqual tolerance, with p2 of the segment before
                            // it. A side with fewer than two segments is left alone.
                            if (wall.WallSides[(int)(tagWallLocation.Top)].Segments.Count >= 2)
                            {
                                wallSegment = wall.WallSides[(int)(tagWallLocation.Top)].Segments[wall.WallSides[(int)(tagWallLocation.Top)].Segments.Count - 1];
                                otherSegment = wall.WallSides[(int)(tagWallLocation.Top)].Segments[wall.WallSides[(int)(tagWallLocation.Top)].Segments.Count - 2];

                                if (wallSegment.p1.NearEqual(otherSegment.p2))
                                    wall.WallSides[(int)(tagWallLocation.Top)].Segments.Remove(wallSegment);
                            }

                            // The same test runs on Bottom using its first two segments: the first
                            // is dropped when it ends where the second starts.
                            if (wall.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count >= 2)
                            {
                                wallSegment = wall.WallSides[(int)(tagWallLocation.Bottom)].Segments[0];
                                otherSegment = wall.WallSides[(int)(tagWallLocation.Bottom)].Segments[1];

                                if (wallSegment.p2.NearEqual(otherSegment.p1))
                                    wall.WallSides[(int)(tagWallLocation.Bottom)].Segments.Remove(wallSegment);
                            }

                            // The outline is rebuilt once, after both sides have been edited.
                            wall.BuildEdgesFromSegments(false);

                            break;

                        case IntersectionLocation.End:

                            // End mirrors Beginning with the sides swapped: Bottom loses its last
                            // segment and Top its first, each only when it touches its neighbour.
                            if (wall.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count >= 2)
                            {
                                wallSegment = wall.WallSides[(int)(tagWallLocation.Bottom)].Segments[wall.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count - 1];
                                otherSegment = wall.WallSides[(int)(tagWallLocation.Bottom)].Segments[wall.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count - 2];

                                if (wallSegment.p1.NearEqual(otherSegment.p2))
                                    wall.WallSides[(int)(tagWallLocation.Bottom)].Segments.Remove(wallSegment);
                            }

                            if (wall.WallSides[(int)(tagWallLocation.Top)].Segments.Count >= 2)
                            {
                                wallSegment = wall.WallSides[(int)(tagWallLocation.Top)].Segments[0];
                                otherSegment = wall.WallSides[(int)(tagWallLocation.Top)].Segments[1];

                                if (wallSegment.p2.NearEqual(otherSegment.p1))
                                    wall.WallSides[(int)(tagWallLocation.Top)].Segments.Remove(wallSegment);
                            }

                            wall.BuildEdgesFromSegments(false);

                            break;
                    }
                }
                else
                {
                    // This is the same cleanup as above, applied to other because wall is the one
                    // that is Between.
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:

                            if (other.WallSides[(int)(tagWallLocation.Top)].Segments.Count >= 2)
                            {
                                wallSegment = other.WallSides[(int)(tagWallLocation.Top)].Segments[other.WallSides[(int)(tagWallLocation.Top)].Segments.Count - 1];
                                otherSegment = other.WallSides[(int)(tagWallLocation.Top)].Segments[other.WallSides[(int)(tagWallLocation.Top)].Segments.Count - 2];

                                if (wallSegment.p1.NearEqual(otherSegment.p2))
                                    other.WallSides[(int)(tagWallLocation.Top)].Segments.Remove(wallSegment);
                            }

                            if (other.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count >= 2)
                            {
                                wallSegment = other.WallSides[(int)(tagWallLocation.Bottom)].Segments[0];
                                otherSegment = other.WallSides[(int)(tagWallLocation.Bottom)].Segments[1];

                                if (wallSegment.p2.NearEqual(otherSegment.p1))
                                    other.WallSides[(int)(tagWallLocation.Bottom)].Segments.Remove(wallSegment);
                            }

                            other.BuildEdgesFromSegments(false);

                            break;

                        case IntersectionLocation.End:

                            if (other.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count >= 2)
                            {
                                wallSegment = other.WallSides[(int)(tagWallLocation.Bottom)].Segments[other.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count - 1];
                                otherSegment = other.WallSides[(int)(tagWallLocation.Bottom)].Segments[other.WallSides[(int)(tagWallLocation.Bottom)].Segments.Count - 2];

                                if (wallSegment.p1.NearEqual(otherSegment.p2))
                                    other.WallSides[(int)(tagWallLocation.Bottom)].Segments.Remove(wallSegment);
                            }

                            if (other.WallSides[(int)(tagWallLocation.Top)].Segments.Count >= 2)
                            {
                                wallSegment = other.WallSides[(int)(tagWallLocation.Top)].Segments[0];
                                otherSegment = other.WallSides[(int)(tagWallLocation.Top)].Segments[1];

                                if (wallSegment.p2.NearEqual(otherSegment.p1))
                                    other.WallSides[(int)(tagWallLocation.Top)].Segments.Remove(wallSegment);
                            }

                            other.BuildEdgesFromSegments(false);

                            break;
                    }
                }

                // Any other location for the non-Between wall skips the cleanup but still reports
                // success.
                return true;
            }


            CyMath.Vector2 intersectionPoint = new CyMath.Vector2();

            // Walls count as parallel when their directions match within dlz, either as given or
            // with one reversed, so walls pointing in opposite directions also qualify. The flag
            // later narrows cap removal and routes the join to dpq instead of dmn.
            bool parallel = wall.Direction.NearEqual(other.Direction, dlz) || wall.Direction.NearEqual(other.Direction.Inverted(), dlz);

            WallSegment referenceSegment = null, newSegment = null;

            // The first pass prepares wall. At an end it removes the cap segment that meets the
            // joining long side; in the middle it splits a long-side segment.
            switch (wallLocation)
            {
                case IntersectionLocation.Beginning:
                    // At Beginning the long side used is Top and the cap is Left.
                    wallSegment = dml(wall, (int)tagWallLocation.Top, false);

                    if (wallSegment != null)
                    {
                        // The loop looks for the cap segment whose p1 meets wallSegment.p2. That
                        // segment is removed when the walls are not parallel, or when its far
                        // point p2 lies inside other's polygon. The loop stops at the first match
                        // whether or not it removes anything, so it never resumes after the list
                        // has changed.
                        foreach (WallSegment segment in wall.WallSides[(int)(tagWallLocation.Left)].Segments)
                        {
                            if (segment.p1.NearEqual(wallSegment.p2))
                            {
                                if (!parallel || other.TopViewEdgesIntersected.IsPointInside(segment.p2, false, false))
                                {
                                    wall.WallSides[(int)(tagWallLocation.Left)].Segments.Remove(segment);
                                    break;
                                }
                                else
                                    break;
                            }
                        }
                    }
                    break;

                case IntersectionLocation.End:
                    // At End the long side is Bottom and the cap is Right; the matching rules are
                    // the same as for Beginning.
                    wallSegment = dml(wall, (int)tagWallLocation.Bottom, false);

                    if (wallSegment != null)
                    {
                        foreach (WallSegment segment in wall.WallSides[(int)(tagWallLocation.Right)].Segments)
                        {
                            if (segment.p1.NearEqual(wallSegment.p2))
                            {
                                if (!parallel || other.TopViewEdgesIntersected.IsPointInside(segment.p2, false, false))
                                {
                                    wall.WallSides[(int)(tagWallLocation.Right)].Segments.Remove(segment);
                                    break;
                                }
                                else
                                    break;
                            }
                        }
                    }
                    break;

                case IntersectionLocation.Between:
                    // wall is Between, so the side of wall to split is chosen according to where
                    // other touches it.
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:

                            // The reference is other's Bottom segment from dml, and dpf first
                            // looks for a matching segment on wall's Bottom.
                            referenceSegment = dml(other, (int)tagWallLocation.Bottom, true);
                            wallSegment = dpf(wall, (int)tagWallLocation.Bottom, referenceSegment);

                            // Bottom is rejected when nothing was found or when the reference
                            // segment's p2 lies on its left side; Top is then tried.
                            if (wallSegment == null || wallSegment.OnLeftSide(referenceSegment.p2))
                                wallSegment = dpf(wall, (int)tagWallLocation.Top, referenceSegment);

                            // This fallback runs when neither side matched. dpf is called again
                            // with its extra true flag on both sides, and the candidate nearer to
                            // the reference's p1 wins. Example: bottom at 0.2 and top at 0.5 gives
                            // bottom, and equal distances also give bottom.
                            if (wallSegment == null)
                            {
                                WallSegment bottomCandidate = dpf(wall, (int)tagWallLocation.Bottom, referenceSegment, true);
                                WallSegment topCandidate = dpf(wall, (int)tagWallLocation.Top, referenceSegment, true);

                                if (bottomCandidate != null && topCandidate != null)
                                {
                                    double bottomDistance = bottomCandidate.GetDistanceTo(referenceSegment.p1);
                                    double topDistance = topCandidate.GetDistanceTo(referenceSegment.p1);

                                    if (bottomDistance <= topDistance)
                                        wallSegment = bottomCandidate;
                                    else
                                        wallSegment = topCandidate;
                                }
                                else if (bottomCandidate != null && topCandidate == null)
                                    wallSegment = bottomCandidate;
                                else if (bottomCandidate == null && topCandidate != null)
                                    wallSegment = topCandidate;
                            }

                            if (wallSegment != null)
                            {
                                // The chosen segment is split by inserting a copy with the same
                                // endpoints right after it in its own side list. The copy is
                                // marked Divided and the original cleared, and dme is called with
                                // the copy and the original's Next. wallSegment still refers to
                                // the original, and that original is what gets joined at the end.
                                newSegment = new WallSegment(wallSegment.WallSide, wallSegment.p1, wallSegment.p2);

                                wallSegment.Divided = false;
                                newSegment.Divided = true;
                                dme(newSegment, wallSegment.Next);
                                // The side list is found through the segment's WallSide.Location,
                                // which can be Bottom or Top depending on which search succeeded.
                                int index = wall.WallSides[(int)(wallSegment.WallSide.Location)].Segments.IndexOf(wallSegment);
                                wall.WallSides[(int)(wallSegment.WallSide.Location)].Segments.Insert(index + 1, newSegment);
                            }

                            break;

                        case IntersectionLocation.End:

                            // For End the reference is other's Top segment. The left-side test
                            // uses its p1 and the fallback distances use its p2.
                            referenceSegment = dml(other, (int)tagWallLocation.Top, true);
                            wallSegment = dpf(wall, (int)tagWallLocation.Bottom, referenceSegment);

                            if (wallSegment == null || wallSegment.OnLeftSide(referenceSegment.p1))
                                wallSegment = dpf(wall, (int)tagWallLocation.Top, referenceSegment);

                            if (wallSegment == null)
                            {
                                WallSegment bottomCandidate = dpf(wall, (int)tagWallLocation.Bottom, referenceSegment, true);
                                WallSegment topCandidate = dpf(wall, (int)tagWallLocation.Top, referenceSegment, true);

                                if (bottomCandidate != null && topCandidate != null)
                                {
                                    double bottomDistance = bottomCandidate.GetDistanceTo(referenceSegment.p2);
                                    double topDistance = topCandidate.GetDistanceTo(referenceSegment.p2);

                                    if (bottomDistance <= topDistance)
                                        wallSegment = bottomCandidate;
                                    else
                                        wallSegment = topCandidate;
                                }
                                else if (bottomCandidate != null && topCandidate == null)
                                    wallSegment = bottomCandidate;
                                else if (bottomCandidate == null && topCandidate != null)
                                    wallSegment = topCandidate;
                            }

                            if (wallSegment != null)
                            {
                                newSegment = new WallSegment(wallSegment.WallSide, wallSegment.p1, wallSegment.p2);

                                wallSegment.Divided = false;
                                newSegment.Divided = true;
                                dme(newSegment, wallSegment.Next);
                                int index = wall.WallSides[(int)(wallSegment.WallSide.Location)].Segments.IndexOf(wallSegment);
                                wall.WallSides[(int)(wallSegment.WallSide.Location)].Segments.Insert(index + 1, newSegment);
                            }

                            break;

                        // Both walls are in the middle: dpm is applied from wall to other only,
                        // and the pair counts as handled without a join.
                        case IntersectionLocation.Between:
                            dpm(wall, other);
                            return true;
                    }
                    break;
            }

            // The second pass prepares other the same way, with Top and Bottom swapped relative to
            // the first pass and dml called with true.
            switch (otherLocation)
            {
                case IntersectionLocation.Beginning:
                    // At Beginning, other uses Bottom with the Left cap. Here the cap segment must
                    // end (p2) at the long segment's p1, and the cap's p1 is tested against wall's
                    // polygon.
                    otherSegment = dml(other, (int)tagWallLocation.Bottom, true);

                    if (otherSegment != null)
                    {
                        foreach (WallSegment segment in other.WallSides[(int)(tagWallLocation.Left)].Segments)
                        {
                            if (segment.p2.NearEqual(otherSegment.p1))
                            {
                                if (!parallel || wall.TopViewEdgesIntersected.IsPointInside(segment.p1, false, false))
                                {
                                    other.WallSides[(int)(tagWallLocation.Left)].Segments.Remove(segment);
                                    break;
                                }
                                else
                                    break;
                            }
                        }
                    }
                    break;

                case IntersectionLocation.End:

                    // At End, other uses Top with the Right cap, with the same end-to-start
                    // matching as at Beginning.
                    otherSegment = dml(other, (int)tagWallLocation.Top, true);

                    if (otherSegment != null)
                    {
                        foreach (WallSegment segment in other.WallSides[(int)(tagWallLocation.Right)].Segments)
                        {
                            if (segment.p2.NearEqual(otherSegment.p1))
                            {
                                if (!parallel || wall.TopViewEdgesIntersected.IsPointInside(segment.p1, false, false))
                                {
                                    other.WallSides[(int)(tagWallLocation.Right)].Segments.Remove(segment);
                                    break;
                                }
                                else
                                    break;
                            }
                        }
                    }
                    break;

                case IntersectionLocation.Between:

                    switch (wallLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // Wall ends inside other. As in the End branch, a left-side test
                            // decides whether to fall back to the top side.
                            referenceSegment = dml(wall, (int)tagWallLocation.Top, false);
                            // The reference is wall's Top segment from dml, and other's Bottom is
                            // searched first.
                            otherSegment = dpf(other, (int)tagWallLocation.Bottom, referenceSegment);

                            if (otherSegment == null || otherSegment.OnLeftSide(referenceSegment.p1))
                                otherSegment = dpf(other, (int)tagWallLocation.Top, referenceSegment);

                            // This is the same nearest-candidate fallback as in the first pass,
                            // measured to the reference's p1.
                            if (otherSegment == null)
                            {
                                WallSegment bottomCandidate = dpf(other, (int)tagWallLocation.Bottom, referenceSegment, true);
                                WallSegment topCandidate = dpf(other, (int)tagWallLocation.Top, referenceSegment, true);

                                if (bottomCandidate != null && topCandidate != null)
                                {
                                    double bottomDistance = bottomCandidate.GetDistanceTo(referenceSegment.p1);
                                    double topDistance = topCandidate.GetDistanceTo(referenceSegment.p1);

                                    if (bottomDistance <= topDistance)
                                        otherSegment = bottomCandidate;
                                    else
                                        otherSegment = topCandidate;
                                }
                                else if (bottomCandidate != null && topCandidate == null)
                                    otherSegment = bottomCandidate;
                                else if (bottomCandidate == null && topCandidate != null)
                                    otherSegment = topCandidate;
                            }

                            if (otherSegment != null)
                            {
                                // Unlike the first pass, the copy goes in front of the original
                                // (Insert at index, not index + 1), and otherSegment still refers
                                // to the original.
                                newSegment = new WallSegment(otherSegment.WallSide, otherSegment.p1, otherSegment.p2);

                                otherSegment.Divided = false;
                                newSegment.Divided = true;
                                dme(newSegment, otherSegment.Next);
                                int index = other.WallSides[(int)(otherSegment.WallSide.Location)].Segments.IndexOf(otherSegment);
                                other.WallSides[(int)(otherSegment.WallSide.Location)].Segments.Insert(index, newSegment);
                            }

                            break;

                        case IntersectionLocation.End:
                            // For End the reference is wall's Bottom segment. The left-side test
                            // uses its p1 and the fallback distances use its p2.
                            referenceSegment = dml(wall, (int)tagWallLocation.Bottom, false);
                            otherSegment = dpf(other, (int)tagWallLocation.Bottom, referenceSegment);

                            if (otherSegment == null || otherSegment.OnLeftSide(referenceSegment.p1))
                                otherSegment = dpf(other, (int)tagWallLocation.Top, referenceSegment);

                            if (otherSegment == null)
                            {
                                WallSegment bottomCandidate = dpf(other, (int)tagWallLocation.Bottom, referenceSegment, true);
                                WallSegment topCandidate = dpf(other, (int)tagWallLocation.Top, referenceSegment, true);

                                if (bottomCandidate != null && topCandidate != null)
                                {
                                    double bottomDistance = bottomCandidate.GetDistanceTo(referenceSegment.p2);
                                    double topDistance = topCandidate.GetDistanceTo(referenceSegment.p2);

                                    if (bottomDistance <= topDistance)
                                        otherSegment = bottomCandidate;
                                    else
                                        otherSegment = topCandidate;
                                }
                                else if (bottomCandidate != null && topCandidate == null)
                                    otherSegment = bottomCandidate;
                                else if (bottomCandidate == null && topCandidate != null)
                                    otherSegment = topCandidate;
                            }

                            if (otherSegment != null)
                            {
                                newSegment = new WallSegment(otherSegment.WallSide, otherSegment.p1, otherSegment.p2);

                                otherSegment.Divided = false;
                                newSegment.Divided = true;
                                dme(newSegment, otherSegment.Next);
                                int index = other.WallSides[(int)(otherSegment.WallSide.Location)].Segments.IndexOf(otherSegment);
                                other.WallSides[(int)(otherSegment.WallSide.Location)].Segments.Insert(index, newSegment);
                            }

                            break;

                        case IntersectionLocation.Between:
                            dpm(wall, other);
                            return true;
                    }
                    break;
            }

            // A location of None, or a failed search on either wall, leaves a segment null, and
            // the pair is reported as not joined. Segment edits already made above stay in place.
            if (wallSegment == null || otherSegment == null)
                return false;


            // Parallel walls are joined by dpq, which also receives both locations, and always
            // count as handled.
            if (parallel)
            {
                dpq(wallSegment, otherSegment, wallLocation, otherLocation);
                return true;
            }

            // dmn is tried first with true and then with false. The first mode that yields a point
            // passes that point to dmp together with both segments.
            if (dmn(wallSegment, otherSegment, true, ref intersectionPoint))
            {
                dmp(wallSegment, otherSegment, intersectionPoint);
                return true;
            }
            else if (dmn(wallSegment, otherSegment, false, ref intersectionPoint))
            {
                dmp(wallSegment, otherSegment, intersectionPoint);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Walks a run of walls, joining each wall to the next one dpo picks from walls. It does
        /// nothing for a null list or a list with at most one wall. Otherwise startWall is inserted
        /// at the front of the caller's list, so that list grows by one and the final cleanup
        /// covers the start wall too.
        /// </summary>
        private static void IntersectWallChain(BaseWall startWall, IntersectionLocation startLocation, BaseObjectCollList walls)
        {
            if (walls == null || walls.Count <= 1)
                return;

            walls.Insert(0, startWall);

            // visited is handed to dpo on every step and is not otherwise read here.
            BaseObjectCollList visited = new BaseObjectCollList();
            BaseWall current = startWall;
            BaseWall first = current;
            BaseWall next = null;
            IntersectionLocation currentLocation = startLocation;
            IntersectionLocation nextLocation = IntersectionLocation.None;
            int count = 0;

            do
            {
                // dpo picks the neighbour at currentLocation, and a null result ends the walk
                // before the start wall is reached again.
                next = dpo(current, currentLocation, walls, visited, true);

                if (next == null)
                    break;

                // next's location is computed against current and becomes the location used from
                // next on the following step.
                nextLocation = dof(next, current);

                // checkBetween is false here, so a Between location always goes through the
                // geometric path. Both outlines are rebuilt only when the pair reports success.
                if (IntersectWallPair(current, next, currentLocation, nextLocation, true, false))
                {
                    current.BuildEdgesFromSegments(false);
                    next.BuildEdgesFromSegments(false);
                }

                // After the first step only, the start wall is removed from visited before the
                // next dpo call.
                if (count == 0)
                    visited.Remove(current);

                count++;

                // This caps the number of steps. Example: a list of 4 walls plus the inserted
                // start wall has Count 5, so at most 6 pairs are joined even if the walk never
                // returns to the first wall.
                if (count > walls.Count)
                    break;

                current = next;
                currentLocation = nextLocation;
            }
            while (current != first);

            // After the walk, dmg is run on all four side lists of every wall in the list,
            // including the start wall.
            foreach (BaseWall wall in walls)
            {
                for (int side = 0; side < 4; side++)
                {
                    dmg(wall.WallSides[side].Segments);
                }
            }
        }

        /// <summary>
        /// Resolves the walls that cross wall. Crossing walls that meet wall in its middle, where
        /// either wall is a DivideRoomWall, are handed to dpj and dropped from the caller's
        /// crossingWalls list when dpj succeeds. Every remaining crossing wall goes through dpm in
        /// both directions. Then the segments of wall that lie covered by the crossing walls are
        /// deleted.
        /// </summary>
        private static void IntersectCrossingWalls(BaseWall wall, BaseObjectCollList crossingWalls)
        {
            BaseObjectCollList dividedWalls = new BaseObjectCollList();

            foreach (BaseWall other in crossingWalls)
            {
                if (dof(other, wall) == IntersectionLocation.Between)
                {
                    // dpj receives Between for both walls, and it is tried only when at least one
                    // of the two is a DivideRoomWall.
                    if (wall is DivideRoomWall || other is DivideRoomWall)
                    {
                        if (dpj(wall, IntersectionLocation.Between, other, IntersectionLocation.Between))
                        {
                            dividedWalls.Add(other);
                        }
                    }
                }
            }

            // Removal waits until after the scan, so crossingWalls is not changed while it is
            // being enumerated.
            foreach (BaseWall other in dividedWalls)
            {
                crossingWalls.Remove(other);
            }

            bool trimmed = false;
            foreach (BaseWall other in crossingWalls)
            {
                dof(other, wall);

                // dpm runs from wall to other and then back, and trimmed records that at least one
                // crossing wall remains.
                dpm(wall, other);
                dpm(other, wall);
                trimmed = true;
            }

            // Each segment gets a coverage test. The three flags are combined over all crossing
            // walls, so start, end and midpoint may lie in different walls. The midpoint is tested
            // with false, false and the endpoints with true, true, and only segments with all
            // three flags set are removed.
            if (trimmed)
            {
                for (int side = 0; side < 4; side++)
                {
                    // Segments are collected first and removed after the scan, so the side list is
                    // not changed during its foreach.
                    WallSegmentList removedSegments = new WallSegmentList();
                    foreach (WallSegment segment in wall.WallSides[side].Segments)
                    {
                        Vector2 midPoint = segment.p1.MidPoint(segment.p2);

                        bool startInside = false, endInside = false, midInside = false;

                        foreach (BaseWall other in crossingWalls)
                        {
                            if (other.TopViewEdgesIntersected.IsPointInside(midPoint, false, false))
                                midInside = true;

                            if (other.TopViewEdgesIntersected.IsPointInside(segment.p1, true, true))
                                startInside = true;

                            if (other.TopViewEdgesIntersected.IsPointInside(segment.p2, true, true))
                                endInside = true;
                        }

                        if (midInside & startInside & endInside)
                        {
                            removedSegments.Add(segment);
                        }
                    }

                    foreach (WallSegment segment in removedSegments)
                    {
                        wall.WallSides[side].Segments.Remove(segment);
                    }
                }
            }

            // The outline is rebuilt even when nothing was trimmed.
            wall.BuildEdgesFromSegments(false);
        }

        /// <summary>
        /// Returns true when every ordered pair of distinct walls has direction angles differing by
        /// a multiple of a quarter turn, within 0.001 radians. Example: angles 0.1 and 1.6708
        /// differ by 1.5708, close to π/2, so that pair passes; angles 0 and 0.5 fail, and the
        /// method returns false at once. An empty or one-wall list returns true.
        /// </summary>
        private static bool AreWallsOrthogonal(BaseObjectCollList walls)
        {
            foreach (BaseWall wall in walls)
            {
                foreach (BaseWall other in walls)
                {
                    if (wall != other)
                    {
                        // The absolute difference is compared against 0, π/2, π, 3π/2, 2π and 3π,
                        // so walls pointing in opposite directions (difference π) also pass.
                        double angle = Util.Abs(wall.Direction.Angle - other.Direction.Angle);
                        if (!Util.NearZero(angle, 0.001)
                            && !Util.NearEqual(angle, Math.PI / 2.0, 0.001)
                            && !Util.NearEqual(angle, Math.PI, 0.001)
                            && !Util.NearEqual(angle, 2.0 * Math.PI, 0.001)
                            && !Util.NearEqual(angle, 3.0 * Math.PI, 0.001)
                            && !Util.NearEqual(angle, 1.5 * Math.PI, 0.001))
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Finds the first ordered pair (i, j) with i ≠ j whose locations from dof are not None in
        /// either direction, scanning by i and then by j. When no such pair exists, both outputs
        /// are -1 and the result is false; an empty list also gives false.
        /// </summary>
        private static bool FindIntersectingPair(BaseObjectCollList walls, out int firstIndex, out int secondIndex)
        {
            firstIndex = -1;
            secondIndex = -1;
            for (int i = 0; i < walls.Count; i++)
            {
                BaseWall first = (BaseWall)walls[i];
                for (int j = 0; j < walls.Count; j++)
                {
                    BaseWall second = (BaseWall)walls[j];
                    if (first != second)
                    {
                        IntersectionLocation firstLocation = dof(first, second);
                        IntersectionLocation secondLocation = dof(second, first);

                        if (firstLocation != IntersectionLocation.None
                            && secondLocation != IntersectionLocation.None)
                        {
                            firstIndex = i;
                            secondIndex = j;

                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Picks two walls to join first, trying four rules in order and returning on the first
        /// hit. Rule 1 takes the thickest wall plus another wall of equal thickness and equal layer
        /// widths. Rule 2 takes any two walls with equal layer widths, and rule 3 any two walls of
        /// equal thickness. Rule 4 takes the thickest wall and the thickest one strictly thinner
        /// than it.
        /// </summary>
        private static bool FindMatchingPair(BaseObjectCollList walls, out int firstIndex, out int secondIndex)
        {
            firstIndex = -1;
            secondIndex = -1;

            BaseWall first = null, second = null;
            double maxThickness = 0;

            for (int i = 0; i < walls.Count; i++)
            {
                first = (BaseWall)walls[i];
                // Strict > keeps the earliest of several equally thick walls. Walls with thickness
                // 0 or less are never picked, which leaves firstIndex at -1.
                if (first.Thickness > maxThickness)
                {
                    maxThickness = first.Thickness;
                    firstIndex = i;
                }
            }

            if (firstIndex >= 0)
            {
                first = (BaseWall)walls[firstIndex];
                for (int i = 0; i < walls.Count; i++)
                {
                    if (i != firstIndex)
                    {
                        second = (BaseWall)walls[i];
                        // Layers must match in count and in width at every index, compared with
                        // NearEqual, and the first such wall in list order is taken.
                        if (Util.NearEqual(first.Thickness, second.Thickness)
                                && first.LayoutProps.Layers.Count == second.LayoutProps.Layers.Count)
                        {
                            bool sameLayers = true;
                            for (int layer = 0; layer < first.LayoutProps.Layers.Count; layer++)
                            {
                                if (!Util.NearEqual(first.LayoutProps.Layers[layer].Width, second.LayoutProps.Layers[layer].Width))
                                {
                                    sameLayers = false;
                                    break;
                                }
                            }

                            if (sameLayers)
                            {
                                secondIndex = i;
                                break;
                            }
                        }
                    }
                }
            }

            if (firstIndex >= 0 && secondIndex >= 0)
                return true;


            // Rule 2 ignores thickness. Two walls that both have no layers count as matching,
            // because the width loop then has nothing to reject.
            firstIndex = -1;
            secondIndex = -1;

            for (int i = 0; i < walls.Count; i++)
            {
                first = (BaseWall)walls[i];
                for (int j = 0; j < walls.Count; j++)
                {
                    second = (BaseWall)walls[j];

                    if (first != second && first.LayoutProps.Layers.Count == second.LayoutProps.Layers.Count)
                    {
                        bool sameLayers = true;
                        for (int layer = 0; layer < first.LayoutProps.Layers.Count; layer++)
                        {
                            if (!Util.NearEqual(first.LayoutProps.Layers[layer].Width, second.LayoutProps.Layers[layer].Width))
                            {
                                sameLayers = false;
                                break;
                            }
                        }

                        if (sameLayers)
                        {
                            firstIndex = i;
                            secondIndex = j;

                            return true;
                        }
                    }
                }
            }


            // Rule 3 takes the first ordered pair with near-equal thickness, regardless of layers.
            for (int i = 0; i < walls.Count; i++)
            {
                first = (BaseWall)walls[i];

                for (int j = 0; j < walls.Count; j++)
                {
                    second = (BaseWall)walls[j];

                    if (first != second && Util.NearEqual(first.Thickness, second.Thickness))
                    {
                        firstIndex = i;
                        secondIndex = j;

                        return true;
                    }
                }
            }

            // Rule 4 takes the thickest and the second thickest by strict comparison. Example:
            // thicknesses 0.3, 0.2 and 0.1 give firstIndex 0 and secondIndex 1. With one wall, or
            // when no thinner wall has a thickness above 0, secondIndex stays -1.
            firstIndex = -1;
            secondIndex = -1;

            double thickest = 0.0;

            for (int i = 0; i < walls.Count; i++)
            {
                first = (BaseWall)walls[i];

                if (first.Thickness > thickest)
                {
                    firstIndex = i;
                    thickest = first.Thickness;
                }
            }

            double secondThickest = 0.0;

            for (int i = 0; i < walls.Count; i++)
            {
                first = (BaseWall)walls[i];

                if (first.Thickness < thickest)
                {
                    if (first.Thickness > secondThickest)
                    {
                        secondIndex = i;
                        secondThickest = first.Thickness;
                    }
                }
            }

            // On false, firstIndex can still hold the thickest wall's index while secondIndex is
            // -1.
            if (firstIndex >= 0 && secondIndex >= 0 && firstIndex != secondIndex)
                return true;

            return false;
        }

        /// <summary>
        /// Classifies where wall meets other. dnf is asked about Beginning and then End, in that
        /// order, so a wall matching both reports Beginning. Otherwise None is returned when
        /// RelationTwoPolygons yields the enum's default value for the two polygons, and any other
        /// relation is refined by doh.
        /// </summary>
        private static IntersectionLocation GetIntersectionLocation(BaseWall wall, BaseWall other)
        {
            if (dnf(wall, other, true))
                return IntersectionLocation.Beginning;

            if (dnf(wall, other, false))
                return IntersectionLocation.End;

            if (Intersection2.RelationTwoPolygons(wall.TopViewEdgesIntersected, other.TopViewEdgesIntersected) == default(Intersection2.PolyRelationType))
                return IntersectionLocation.None;

            IntersectionLocation location = doh(wall, other);

            return location;
        }

        /// <summary>
        /// Returns true when wall records an intersection at location with a wall that is not in
        /// walls. Each matching intersectedWalls entry is resolved through the wall's document by
        /// its Guid, and the first entry not found in walls ends the search.
        /// </summary>
        private static bool HasUnlistedIntersection(BaseWall wall, IntersectionLocation location, BaseObjectCollList walls)
        {
            foreach (IntersectionWall intersection in wall.intersectedWalls)
            {
                if (intersection.Location == location)
                {
                    BaseWall other = wall.Document.FindBaseObjectByGuid(intersection.WallGuid) as BaseWall;
                    if (!walls.Contains(other))
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// True only when each wall names the other as its fixed joint at either end. A one-sided
        /// fix does not count.
        /// </summary>
        /// <summary>
        /// True when either wall has fixed one of its ends to the other (one side is enough, unlike
        /// AreMutuallyFixed).
        /// </summary>
        private static bool WallHasFixedIntersection(BaseWall wall, BaseWall other)
        {
            return wall.FixedIntersectedWallBeginning == other || wall.FixedIntersectedWallEnd == other
                || other.FixedIntersectedWallBeginning == wall || other.FixedIntersectedWallEnd == wall;
        }

        /// <summary>
        /// Each direction is checked separately, and either end of a wall may point at the other.
        /// </summary>
        private static bool AreMutuallyFixed(BaseWall wall, BaseWall other)
        {
            bool wallFixed = false, otherFixed = false;

            if (wall.FixedIntersectedWallBeginning == other || wall.FixedIntersectedWallEnd == other)
                wallFixed = true;

            if (other.FixedIntersectedWallBeginning == wall || other.FixedIntersectedWallEnd == wall)
                otherFixed = true;

            if (wallFixed && otherFixed)
                return true;

            return false;
        }

        #endregion
    }
}
