/*
 * Recognises how two walls meet in the top view and, when a joint is recognised, records pairings
 * between their side segments. The tests compare corners of each wall's intersected four-corner
 * outline within tolerance dlz. The code treats corners 0 and 3 as the beginning cap (side 3) and
 * corners 1 and 2 as the end cap (side 1). CheckAtSameCenterPointAndLength and
 * CheckAtSameCenterPointAndConnection send a pair to one of four paths: a middle merge, an
 * end-to-middle join, a room-divider join, or, by direction, either the parallel cascade in
 * CheckAtSameCenterVertex or the angled path. Each check in the parallel cascade either leaves
 * both walls untouched and returns false, or empties caps, looks up side segments, pairs them
 * through addWallSegmentMatch and returns true. The getMatchingSegment overloads find a segment on
 * a side by point, endpoints or line intersection, and splitSegment cuts one segment in two and
 * relinks its neighbours.
 */
using System;
using Torvolio.CaltaRa;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        #region both end connections
        /// <summary>
        /// Jos molemmat seinät on kiinnitetty samasta päästä, 
        /// se on L-peruskiinnitys.
        /// </summary>
        private static bool CheckWallBothEndsIntersectionSameEnd(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
        {
            // Only walls whose thicknesses are NearEqual, using that call's default tolerance
            // rather than dlz, can form this joint; a 100 and a 120 thick wall return false here
            // before any segment is touched.
            if (!Torvolio.CyMath.Util.NearEqual(wall1.Thickness, wall2.Thickness))
            {
                return false;
            }
            // The slots are filled only inside the branch whose four corner tests all pass; on
            // every other path they stay null and nothing is passed on.
            WallSegment rightSegment = null;
            WallSegment leftSegment = null;
            WallSegment rightSegment1 = null;
            WallSegment leftSegment1 = null;
            // Only Beginning and End are handled for v1; Between, or any other value, leaves the
            // switch and the method returns false without changes.
            switch (v1)
            {
                case IntersectionLocation.Beginning:
                    switch (v2)
                    {
                        case IntersectionLocation.Beginning:
                            // All four tests must hold: each end corner of wall1 lies, within dlz,
                            // on an edge of wall2 and each end corner of wall2 on an edge of
                            // wall1. With both beginnings meeting, the pairing is crosswise:
                            // wall1's corner 0 is tested against wall2's edge 2–3 and corner 3
                            // against edge 0–1. This is the layout of two walls that run away from
                            // a shared point in opposite directions.
                            if (wall1.TopViewEdgesIntersected[0].OnLineSegment(wall2.TopViewEdgesIntersected[2], wall2.TopViewEdgesIntersected[3], false, dlz) &&
                                wall1.TopViewEdgesIntersected[3].OnLineSegment(wall2.TopViewEdgesIntersected[0], wall2.TopViewEdgesIntersected[1], false, dlz) &&
                                wall2.TopViewEdgesIntersected[0].OnLineSegment(wall1.TopViewEdgesIntersected[2], wall1.TopViewEdgesIntersected[3], false, dlz) &&
                                wall2.TopViewEdgesIntersected[3].OnLineSegment(wall1.TopViewEdgesIntersected[0], wall1.TopViewEdgesIntersected[1], false, dlz))
                            {
                                // Both beginning caps (side 3) are emptied first, so that only the
                                // long sides remain to be paired.
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                rightSegment = WallIntersector.getMatchingSegment(wall1, 0, true);
                                leftSegment = WallIntersector.getMatchingSegment(wall1, 2, false);
                                rightSegment1 = WallIntersector.getMatchingSegment(wall2, 0, true);
                                leftSegment1 = WallIntersector.getMatchingSegment(wall2, 2, false);
                                // The pairs are crosswise, wall2's side 2 with wall1's side 0 and
                                // wall1's side 2 with wall2's side 0, matching the crosswise
                                // corner tests.
                                WallIntersector.addWallSegmentMatch(leftSegment1, rightSegment);
                                WallIntersector.addWallSegmentMatch(leftSegment, rightSegment1);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // Beginning meets End: corners are compared edge for edge (corner 0 on
                            // edge 0–1, corner 3 on edge 2–3), the layout when both walls run the
                            // same way and wall2's end touches wall1's beginning.
                            if (wall1.TopViewEdgesIntersected[0].OnLineSegment(wall2.TopViewEdgesIntersected[0], wall2.TopViewEdgesIntersected[1], false, dlz) &&
                                wall1.TopViewEdgesIntersected[3].OnLineSegment(wall2.TopViewEdgesIntersected[2], wall2.TopViewEdgesIntersected[3], false, dlz) &&
                                wall2.TopViewEdgesIntersected[1].OnLineSegment(wall1.TopViewEdgesIntersected[0], wall1.TopViewEdgesIntersected[1], false, dlz) &&
                                wall2.TopViewEdgesIntersected[2].OnLineSegment(wall1.TopViewEdgesIntersected[2], wall1.TopViewEdgesIntersected[3], false, dlz))
                            {
                                // wall1 loses its beginning cap (side 3) and wall2 its end cap
                                // (side 1), the two caps at the joint.
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                rightSegment = WallIntersector.getMatchingSegment(wall1, 0, true);
                                leftSegment = WallIntersector.getMatchingSegment(wall1, 2, false);
                                rightSegment1 = WallIntersector.getMatchingSegment(wall2, 0, false);
                                leftSegment1 = WallIntersector.getMatchingSegment(wall2, 2, true);
                                // Same-direction walls pair like sides: side 0 with side 0 and
                                // side 2 with side 2.
                                WallIntersector.addWallSegmentMatch(rightSegment1, rightSegment);
                                WallIntersector.addWallSegmentMatch(leftSegment, leftSegment1);
                                return true;
                            }
                            break;
                        case IntersectionLocation.Between:
                        default:
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (v2)
                    {
                        case IntersectionLocation.Beginning:
                            // wall1's end corners 1 and 2 are tested against wall2's edges 0–1 and
                            // 2–3, and wall2's beginning corners 0 and 3 against wall1's edges
                            // with the same numbers.
                            if (wall1.TopViewEdgesIntersected[1].OnLineSegment(wall2.TopViewEdgesIntersected[0], wall2.TopViewEdgesIntersected[1], false, dlz) &&
                                wall1.TopViewEdgesIntersected[2].OnLineSegment(wall2.TopViewEdgesIntersected[2], wall2.TopViewEdgesIntersected[3], false, dlz) &&
                                wall2.TopViewEdgesIntersected[0].OnLineSegment(wall1.TopViewEdgesIntersected[0], wall1.TopViewEdgesIntersected[1], false, dlz) &&
                                wall2.TopViewEdgesIntersected[3].OnLineSegment(wall1.TopViewEdgesIntersected[2], wall1.TopViewEdgesIntersected[3], false, dlz))
                            {
                                // wall1's end cap (side 1) and wall2's beginning cap (side 3) are
                                // emptied.
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                rightSegment = WallIntersector.getMatchingSegment(wall1, 0, false);
                                leftSegment = WallIntersector.getMatchingSegment(wall1, 2, true);
                                rightSegment1 = WallIntersector.getMatchingSegment(wall2, 0, true);
                                leftSegment1 = WallIntersector.getMatchingSegment(wall2, 2, false);
                                // The argument order is the reverse of the Beginning/End branch:
                                // here wall1's segment comes first on side 0 and wall2's first on
                                // side 2.
                                WallIntersector.addWallSegmentMatch(rightSegment, rightSegment1);
                                WallIntersector.addWallSegmentMatch(leftSegment1, leftSegment);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // Both ends meet: the test is crosswise again, with wall1's corner 1
                            // on wall2's edge 2–3 and corner 2 on edge 0–1, so the walls run
                            // toward each other.
                            if (wall1.TopViewEdgesIntersected[1].OnLineSegment(wall2.TopViewEdgesIntersected[2], wall2.TopViewEdgesIntersected[3], false, dlz) &&
                                wall1.TopViewEdgesIntersected[2].OnLineSegment(wall2.TopViewEdgesIntersected[0], wall2.TopViewEdgesIntersected[1], false, dlz) &&
                                wall2.TopViewEdgesIntersected[1].OnLineSegment(wall1.TopViewEdgesIntersected[2], wall1.TopViewEdgesIntersected[3], false, dlz) &&
                                wall2.TopViewEdgesIntersected[2].OnLineSegment(wall1.TopViewEdgesIntersected[0], wall1.TopViewEdgesIntersected[1], false, dlz))
                            {
                                // Both end caps (side 1) are emptied before the long sides are
                                // paired.
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                rightSegment = WallIntersector.getMatchingSegment(wall1, 0, false);
                                leftSegment = WallIntersector.getMatchingSegment(wall1, 2, true);
                                rightSegment1 = WallIntersector.getMatchingSegment(wall2, 0, false);
                                leftSegment1 = WallIntersector.getMatchingSegment(wall2, 2, true);
                                // Crosswise pairing: wall2's side 0 with wall1's side 2, then
                                // wall1's side 0 with wall2's side 2.
                                WallIntersector.addWallSegmentMatch(rightSegment1, leftSegment);
                                WallIntersector.addWallSegmentMatch(rightSegment, leftSegment1);
                                return true;
                            }
                            break;
                        case IntersectionLocation.Between:
                        default:
                            break;
                    }
                    break;
            }
            // Reached when either location is Between or when the four on-edge tests fail for the
            // given ends.
            return false;
        }
        /// <summary>
        /// Joins two walls where one corner of each lies, within dlz, on an edge of the other.
        /// There is only one test each way instead of the four in the same-end check, and there is
        /// no thickness test. No cap is cleared; instead each wall's cap is paired with a side of
        /// the other wall. CheckAtSameCenterVertex tries it last, in both argument orders.
        /// </summary>
        private static bool CheckWallBothEndsIntersectionDifferentEnd(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
        {
            WallSegment rightSegment = null;
            WallSegment leftSegment = null;
            WallSegment rightSegment1 = null;
            WallSegment leftSegment1 = null;
            WallSegment rightSegment2 = null;
            WallSegment leftSegment2 = null;
            switch (v1)
            {
                case IntersectionLocation.Beginning:
                    switch (v2)
                    {
                        case IntersectionLocation.Beginning:
                            // Both beginnings: wall1's corner 0 must lie on wall2's edge 0–1 and
                            // wall2's corner 0 on wall1's edge 0–1.
                            if (wall1.TopViewEdgesIntersected[0].OnLineSegment(wall2.TopViewEdgesIntersected[0], wall2.TopViewEdgesIntersected[1], false, dlz) &&
                                 wall2.TopViewEdgesIntersected[0].OnLineSegment(wall1.TopViewEdgesIntersected[0], wall1.TopViewEdgesIntersected[1], false, dlz))
                            {
                                // Unlike the same-end check, nothing is emptied. Each wall's
                                // beginning cap (side 3) is paired with the other wall's side 0.
                                rightSegment = WallIntersector.getMatchingSegment(wall1, 0, true);
                                leftSegment1 = WallIntersector.getMatchingSegment(wall1, 3, true);
                                rightSegment1 = WallIntersector.getMatchingSegment(wall2, 0, true);
                                rightSegment2 = WallIntersector.getMatchingSegment(wall2, 3, true);
                                WallIntersector.addWallSegmentMatch(leftSegment1, rightSegment1);
                                WallIntersector.addWallSegmentMatch(rightSegment2, rightSegment);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // wall1's beginning meets wall2's end: wall1's corner 0 must lie on
                            // wall2's edge 2–3 and wall2's corner 2 on wall1's edge 0–1.
                            if (wall1.TopViewEdgesIntersected[0].OnLineSegment(wall2.TopViewEdgesIntersected[2], wall2.TopViewEdgesIntersected[3], false, dlz) &&
                                 wall2.TopViewEdgesIntersected[2].OnLineSegment(wall1.TopViewEdgesIntersected[0], wall1.TopViewEdgesIntersected[1], false, dlz))
                            {
                                // wall1's cap (side 3) is paired with wall2's side 2, and wall2's
                                // end cap (side 1) with wall1's side 0.
                                rightSegment = WallIntersector.getMatchingSegment(wall1, 0, true);
                                leftSegment1 = WallIntersector.getMatchingSegment(wall1, 3, true);
                                rightSegment1 = WallIntersector.getMatchingSegment(wall2, 1, true);
                                rightSegment2 = WallIntersector.getMatchingSegment(wall2, 2, true);
                                WallIntersector.addWallSegmentMatch(leftSegment1, rightSegment2);
                                WallIntersector.addWallSegmentMatch(rightSegment1, rightSegment);
                                return true;
                            }
                            break;
                        case IntersectionLocation.Between:
                        default:
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    // For wall1's end the cases are plain ifs rather than a switch; a v2 of
                    // Between matches neither, and the break leads to false.
                    if (v2 == IntersectionLocation.Beginning)
                    {
                        // wall1's corner 2 must lie on wall2's edge 0–1 and wall2's corner 0 on
                        // wall1's edge 2–3.
                        if (wall1.TopViewEdgesIntersected[2].OnLineSegment(wall2.TopViewEdgesIntersected[0], wall2.TopViewEdgesIntersected[1], false, dlz) &&
                             wall2.TopViewEdgesIntersected[0].OnLineSegment(wall1.TopViewEdgesIntersected[2], wall1.TopViewEdgesIntersected[3], false, dlz))
                        {
                            // wall1's end cap (side 1) is paired with wall2's side 0, and wall2's
                            // beginning cap (side 3) with wall1's side 2.
                            rightSegment = WallIntersector.getMatchingSegment(wall1, 1, true);
                            leftSegment = WallIntersector.getMatchingSegment(wall1, 2, true);
                            rightSegment1 = WallIntersector.getMatchingSegment(wall2, 0, true);
                            leftSegment1 = WallIntersector.getMatchingSegment(wall2, 3, true);
                            WallIntersector.addWallSegmentMatch(rightSegment, rightSegment1);
                            WallIntersector.addWallSegmentMatch(leftSegment1, leftSegment);
                            return true;
                        }
                    }
                    if (v2 == IntersectionLocation.End)
                    {
                        // Both ends: corner 2 of each wall must lie on the other wall's edge 2–3.
                        if (wall1.TopViewEdgesIntersected[2].OnLineSegment(wall2.TopViewEdgesIntersected[2], wall2.TopViewEdgesIntersected[3], false, dlz) &&
                             wall2.TopViewEdgesIntersected[2].OnLineSegment(wall1.TopViewEdgesIntersected[2], wall1.TopViewEdgesIntersected[3], false, dlz))
                        {
                            // Each end cap (side 1) is paired with the other wall's side 2.
                            rightSegment = WallIntersector.getMatchingSegment(wall1, 1, true);
                            leftSegment = WallIntersector.getMatchingSegment(wall1, 2, true);
                            rightSegment1 = WallIntersector.getMatchingSegment(wall2, 1, true);
                            leftSegment1 = WallIntersector.getMatchingSegment(wall2, 2, true);
                            WallIntersector.addWallSegmentMatch(rightSegment, leftSegment1);
                            WallIntersector.addWallSegmentMatch(rightSegment1, leftSegment);
                            return true;
                        }
                    }
                    break;
            }
            return false;
        }
        /// <summary>
        /// This is the stricter form of the single-corner matching. Both end corners must match, each within
        /// tolerance dlz, because the pair is joined with AND. Only the crosswise pairing counts,
        /// for example corner 1 with other corner 0 and corner 2 with other corner 3. The branch
        /// structure, the sides cleared and the edge pairings mirror the single-corner joint. The difference is that
        /// each pair is passed straight to addWallSegmentMatch without a line intersection, so no Hit check gates any
        /// change.
        /// </summary>
        private static bool CheckWallEndsOverlapping(BaseWall wall, IntersectionLocation wallLocation, BaseWall otherWall, IntersectionLocation otherLocation)
        {
            // Only Beginning and End are matched; a wallLocation of Between passes neither outer
            // test, and the method returns false. Both cap corners must coincide, not merely lie
            // on an edge, so the two caps lie on top of each other in full.
            if (wallLocation != IntersectionLocation.Beginning)
            {
                if (wallLocation == IntersectionLocation.End)
                {
                    if (otherLocation == IntersectionLocation.Beginning)
                    {
                        // wall ends where otherWall begins: corner 1 must equal other corner 0 and
                        // corner 2 must equal other corner 3, the layout of two walls continuing
                        // in the same direction.
                        if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz) && wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz))
                        {
                            // Both coinciding caps are emptied, then the sides are paired side 0
                            // with side 0 and side 2 with side 2.
                            wall.WallSides[1].Segments.Clear();
                            otherWall.WallSides[3].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, true);
                            // The argument order mirrors the calls in the single-corner matching branch; keep
                            // it the same when editing either method.
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2);
                            return true;
                        }
                    }
                    else if (otherLocation == IntersectionLocation.End && wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz) && wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz))
                    {
                        // Both ends coincide crosswise (corner 1 with other corner 2, corner 2
                        // with other corner 1), so the walls point toward each other. Both end
                        // caps are emptied, and each side 0 is paired with the other wall's side
                        // 2.
                        wall.WallSides[1].Segments.Clear();
                        otherWall.WallSides[1].Segments.Clear();
                        WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                        WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                        WallIntersector.addWallSegmentMatch(wallSegment, otherSegment);
                        WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                        WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, false);
                        WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2);
                        return true;
                    }
                }
            }
            else if (otherLocation == IntersectionLocation.Beginning)
            {
                // Both beginnings coincide crosswise: corner 0 with other corner 3 and corner 3
                // with other corner 0.
                if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz) && wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz))
                {
                    // Both beginning caps are emptied. wall's side 0 is then paired with
                    // otherWall's side 2, and wall's side 2 with otherWall's side 0.
                    wall.WallSides[3].Segments.Clear();
                    otherWall.WallSides[3].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, false);
                    WallIntersector.addWallSegmentMatch(otherSegment, wallSegment);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, true);
                    WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2);
                    return true;
                }
            }
            else if (otherLocation == IntersectionLocation.End && wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz) && wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz))
            {
                // wall begins where otherWall ends, corner for corner. wall's side 3 and
                // otherWall's side 1 are emptied, and like sides are paired.
                wall.WallSides[3].Segments.Clear();
                otherWall.WallSides[1].Segments.Clear();
                WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, true);
                WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, false);
                WallIntersector.addWallSegmentMatch(otherSegment, wallSegment);
                WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, false);
                WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, true);
                WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2);
                return true;
            }
            // Also reached when the location pair fits but a corner differs by more than dlz; a
            // Beginning/Beginning mismatch does not go on to the End test.
            return false;
        }

        /// <summary>
        /// The checks run in order and the first match wins. The single-corner tests (NearEqual
        /// alone) come before the combined tests that also require a corner to lie on the facing
        /// edge. So when two corners coincide, the single-corner branch handles the joint even if a
        /// combined test would also match. Reordering the checks changes which branch runs. All
        /// comparisons use tolerance dlz.
        /// </summary>
        private static bool CheckAtWallEndCornerToCorner(BaseWall wall, IntersectionLocation wallLocation, BaseWall otherWall, IntersectionLocation otherLocation)
        {
            // A wallLocation of Between matches no branch, so the method returns false. In each
            // location pair the tests come in a fixed order: two with a single coinciding corner,
            // then four combined ones, and each success returns at once.
            if (wallLocation != IntersectionLocation.Beginning)
            {
                if (wallLocation == IntersectionLocation.End)
                {
                    if (otherLocation == IntersectionLocation.Beginning)
                    {
                        // wall's corner 1 sits on otherWall's corner 3, so the walls touch at one
                        // corner only and no cap is emptied. wall's side 0 is paired with
                        // otherWall's beginning cap (side 3), passing that wall segment's p2 as
                        // the point. otherWall's side 2 is paired with wall's end cap (side 1) at
                        // otherWall's segment's p2.
                        if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz))
                        {
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 3, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                        // The other single-corner case, corner 2 on other corner 0. wall's end cap
                        // is paired with otherWall's side 0 at that segment's p1, and otherWall's
                        // cap with wall's side 2 at wall's segment's p1.
                        if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz))
                        {
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, otherSegment.p1);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 3, true);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, wallSegment2.p1);
                            return true;
                        }
                        // Corner 1 coincides with other corner 0, and wall's corner 2 lies on
                        // otherWall's cap edge 0–3. wall's whole end cap then lies within the
                        // other's cap, for example a 100-thick wall ending flush at that corner
                        // against a 200-thick one. So wall's own end cap is emptied.
                        if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz) && wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                        {
                            wall.WallSides[1].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 3, true);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, wallSegment2.p1);
                            return true;
                        }
                        // The same coinciding corner, but otherWall's corner 3 lies on wall's end
                        // cap 1–2. So otherWall's cap lies within wall's cap, and otherWall's
                        // beginning cap (side 3) is emptied instead.
                        if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                        {
                            otherWall.WallSides[3].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                        // Coinciding corners on the other edge (corner 2 with other corner 3),
                        // with wall's corner 1 on otherWall's cap: wall's end cap is emptied.
                        if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz) && wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                        {
                            wall.WallSides[1].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 3, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                        // Corner 2 with other corner 3, and otherWall's corner 0 on wall's end
                        // cap: otherWall's beginning cap is emptied.
                        if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                        {
                            otherWall.WallSides[3].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, otherSegment.p1);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                    }
                    else if (otherLocation == IntersectionLocation.End)
                    {
                        // Both ends meet, so corner numbers pair crosswise for a flush joint.
                        // Corner 1 on other corner 1 means the walls touch at one corner only, so
                        // nothing is emptied.
                        if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz))
                        {
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 1, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                        // Corner 2 on other corner 2 is the other single-corner case for two ends;
                        // again no cap is emptied.
                        if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz))
                        {
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 1, true);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                        // Corner 1 on other corner 2, plus wall's corner 2 on otherWall's end cap
                        // 1–2: wall's end cap is emptied.
                        if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz) && wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                        {
                            wall.WallSides[1].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 1, true);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, wallSegment2.p1);
                            return true;
                        }
                        // The same corners, but otherWall's corner 1 lies on wall's end cap, so
                        // otherWall's end cap (side 1) is emptied.
                        if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                        {
                            otherWall.WallSides[1].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                        // Corner 2 on other corner 1, plus wall's corner 1 on otherWall's end cap:
                        // wall's end cap is emptied.
                        if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz) && wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                        {
                            wall.WallSides[1].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, false);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 1, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                        // Corner 2 on other corner 1, with otherWall's corner 2 on wall's end cap:
                        // otherWall's end cap is emptied.
                        if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                        {
                            otherWall.WallSides[1].Segments.Clear();
                            WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 1, true);
                            WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                            WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, otherSegment.p1);
                            WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, true);
                            WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, false);
                            WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                            return true;
                        }
                    }
                }
            }
            else if (otherLocation == IntersectionLocation.Beginning)
            {
                // Both beginnings: the single-corner tests compare like-numbered corners (0 with
                // 0, then 3 with 3). Two walls whose beginnings face each other touch at one
                // corner only in that case, so no cap is emptied.
                if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz))
                {
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 3, true);
                    WallIntersector.addWallSegmentMatch(otherSegment, wallSegment, otherSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, true);
                    WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2, wallSegment2.p2);
                    return true;
                }
                // Corner 3 on other corner 3. wall's side 2 is paired with otherWall's cap (side
                // 3), and otherWall's side 2 with wall's cap.
                if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz))
                {
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 3, true);
                    WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, false);
                    WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                    return true;
                }
                // Corner 0 on other corner 3, plus wall's corner 3 on otherWall's cap edge 0–3:
                // wall's beginning cap is emptied.
                if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz) && wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                {
                    wall.WallSides[3].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, false);
                    WallIntersector.addWallSegmentMatch(otherSegment, wallSegment, otherSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 3, true);
                    WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2, wallSegment2.p2);
                    return true;
                }
                // The same corners, but otherWall's corner 0 lies on wall's cap edge 0–3, so
                // otherWall's beginning cap is emptied.
                if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                {
                    otherWall.WallSides[3].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, false);
                    WallIntersector.addWallSegmentMatch(otherSegment, wallSegment, otherSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, true);
                    WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2, otherSegment2.p1);
                    return true;
                }
                // Corner 3 on other corner 0, plus wall's corner 0 on otherWall's cap: wall's
                // beginning cap is emptied.
                if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz) && wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                {
                    wall.WallSides[3].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, true);
                    WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 3, true);
                    WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, wallSegment2.p1);
                    return true;
                }
                // Corner 3 on other corner 0, with otherWall's corner 3 on wall's cap: otherWall's
                // beginning cap is emptied.
                if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                {
                    otherWall.WallSides[3].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, true);
                    WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, false);
                    WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                    return true;
                }
            }
            else if (otherLocation == IntersectionLocation.End)
            {
                // wall's beginning against otherWall's end. Corner 0 on other corner 2, and in the
                // next test corner 3 on other corner 1, are the single-corner cases that leave
                // both caps in place.
                if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz))
                {
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                    WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 1, true);
                    WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                    return true;
                }
                if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz))
                {
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, false);
                    WallIntersector.addWallSegmentMatch(otherSegment, wallSegment, otherSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 1, true);
                    WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2, wallSegment2.p2);
                    return true;
                }
                // Corner 0 on other corner 1, plus wall's corner 3 on otherWall's end cap 1–2:
                // wall's beginning cap is emptied.
                if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz) && wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                {
                    wall.WallSides[3].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, false);
                    WallIntersector.addWallSegmentMatch(otherSegment, wallSegment, otherSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 1, true);
                    WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2, wallSegment2.p2);
                    return true;
                }
                // The same corners, with otherWall's corner 2 on wall's cap 0–3: otherWall's end
                // cap is emptied.
                if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                {
                    otherWall.WallSides[1].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 0, false);
                    WallIntersector.addWallSegmentMatch(otherSegment, wallSegment, otherSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 2, true);
                    WallIntersector.addWallSegmentMatch(wallSegment2, otherSegment2, otherSegment2.p1);
                    return true;
                }
                // Corner 3 on other corner 2, plus wall's corner 0 on otherWall's end cap: wall's
                // beginning cap is emptied.
                if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz) && wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.dlz))
                {
                    wall.WallSides[3].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                    WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 0, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 1, true);
                    WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, wallSegment2.p1);
                    return true;
                }
                // Corner 3 on other corner 2, with otherWall's corner 1 on wall's cap: otherWall's
                // end cap is emptied.
                if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.dlz) && otherWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.dlz))
                {
                    otherWall.WallSides[1].Segments.Clear();
                    WallSegment wallSegment = WallIntersector.getMatchingSegment(wall, 2, false);
                    WallSegment otherSegment = WallIntersector.getMatchingSegment(otherWall, 2, true);
                    WallIntersector.addWallSegmentMatch(wallSegment, otherSegment, wallSegment.p2);
                    WallSegment wallSegment2 = WallIntersector.getMatchingSegment(wall, 3, true);
                    WallSegment otherSegment2 = WallIntersector.getMatchingSegment(otherWall, 0, true);
                    WallIntersector.addWallSegmentMatch(otherSegment2, wallSegment2, otherSegment2.p2);
                    return true;
                }
            }
            // Returned for Between on either side and whenever none of the six tests for the
            // location pair holds; no segment is touched on this path.
            return false;
        }

        /// <summary>
        /// Handles two end caps that overlap each other in part. An end corner of L must lie on U's
        /// cap edge, and an end corner of U on L's cap edge, both within dlz. Each location pair
        /// offers two such corner combinations, tried in order. No cap is emptied; each cap is
        /// paired with a side of the other wall. CheckAtSameCenterVertex calls it with the walls in
        /// both orders.
        /// </summary>
        private static bool CheckAtWallEndRightSideToCorner(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            WallSegment LS1 = null;
            WallSegment LS2 = null;
            WallSegment LE1 = null;
            WallSegment LE2 = null;
            WallSegment RS1 = null;
            WallSegment RS2 = null;
            WallSegment RE1 = null;
            WallSegment RE2 = null;

            // A Between value for F or P leaves the switches, and the method returns false.
            switch (F)
            {
                case IntersectionLocation.Beginning:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // Nested tests: first L's corner 0 on U's beginning cap 0–3, then U's
                            // corner 0 on L's beginning cap 0–3. If either fails, the alternative
                            // with both corners 3 is tried.
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // L's side 0 is paired with U's cap (side 3), and L's cap with
                                    // U's side 0.
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, true);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(RE2, LS1);
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, true);
                                    WallIntersector.addWallSegmentMatch(LE2, RS1);
                                    return true;
                                }
                            }
                            // The alternative on the corner-3 ends. L's side 2 is paired with U's
                            // cap, and U's side 2 with L's cap.
                            if (L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[3].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, false);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(LE1, RE2);
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, false);
                                    WallIntersector.addWallSegmentMatch(RE1, LE2);
                                    return true;
                                }
                            }
                            break;
                        case IntersectionLocation.End:
                            // F Beginning, P End: L's corner 0 must lie on U's end cap 1–2, and
                            // U's corner 2 on L's cap 0–3.
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // U's end cap (side 1) is paired with L's side 0, and L's
                                    // beginning cap with U's side 2.
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, true);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    WallIntersector.addWallSegmentMatch(RS2, LS1);
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, true);
                                    WallIntersector.addWallSegmentMatch(LE2, RE1);
                                    return true;
                                }
                            }
                            // The alternative with L's corner 3 and U's corner 1. U's side 0 is
                            // paired with L's cap, and L's side 2 with U's end cap.
                            if (L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[1].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, false);
                                    WallIntersector.addWallSegmentMatch(RS1, LE2);
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, false);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    WallIntersector.addWallSegmentMatch(LE1, RS2);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // F End, P Beginning: L's corner 1 must lie on U's cap 0–3, and U's
                            // corner 3 on L's end cap 1–2.
                            if (L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[3].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // L's side 0 is paired with U's beginning cap, and U's side 2
                                    // with L's end cap (side 1).
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, false);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(LS1, RE2);
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, false);
                                    WallIntersector.addWallSegmentMatch(RE1, LS2);
                                    return true;
                                }
                            }
                            // The alternative with L's corner 2 and U's corner 0. L's end cap is
                            // paired with U's side 0, and U's cap with L's side 2.
                            if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, true);
                                    WallIntersector.addWallSegmentMatch(LS2, RS1);
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, true);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(RE2, LE1);
                                    return true;
                                }
                            }
                            break;
                        case IntersectionLocation.End:
                            // Both ends: corner 1 of each wall must lie on the other's end cap
                            // 1–2; if that fails, the corner-2 alternative follows.
                            if (L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[1].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // L's side 0 is paired with U's end cap, and U's side 0 with
                                    // L's end cap.
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, false);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    WallIntersector.addWallSegmentMatch(LS1, RS2);
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, false);
                                    WallIntersector.addWallSegmentMatch(RS1, LS2);
                                    return true;
                                }
                            }
                            if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, dlz))
                            {
                                if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // L's end cap is paired with U's side 2, and U's end cap with
                                    // L's side 2.
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, true);
                                    WallIntersector.addWallSegmentMatch(LS2, RE1);
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, true);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    WallIntersector.addWallSegmentMatch(RS2, LE1);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;
            }
            // No segment is touched on this path.
            return false;
        }

        /// <summary>
        /// Joins the end of L onto U's cap when the walls differ in thickness. Either L's end lies
        /// inside U's outline without its side edges crossing U's cap line, or both of L's end
        /// corners lie on U's cap edge. L's cap is emptied, and U's cap is rebuilt as one segment
        /// spanning the whole cap and handed to InsertWallSegment2, whose result is paired with one
        /// of L's sides. CheckAtSameCenterVertex calls it in both argument orders.
        /// </summary>
        private static bool CheckAtWallEndLeftSideToCorner(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            // this test excludes walls of equal thickness
            if (Util.NearEqual(L.Thickness, U.Thickness))
                return false;
            //
            WallSegment LS = null;
            WallSegment LS2 = null;
            WallSegment LE1 = null;
            WallSegment RE1 = null;
            WallSegment next = null;
            // hit records whether the inside-outline test passed; while it stays false, the
            // on-edge test decides.
            bool hit = false;
            //
            switch (F)
            {
                case IntersectionLocation.Beginning:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            hit = false;

                            var test4 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[0], L.TopViewEdgesIntersected[1],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            var test5 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[2], L.TopViewEdgesIntersected[3],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            if (test4.Type == Intersection2.LineIntersectionType.NoIntersection && test5.Type == Intersection2.LineIntersectionType.NoIntersection)
                            {
                                if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                                {
                                    if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                                    {
                                        hit = true;
                                    }
                                }
                            }

                            // Without a hit, both of L's beginning corners must lie on U's cap
                            // edge within dlz. A break leaves only the inner switch, and the outer
                            // break then returns false before any segment is touched.
                            if (hit == false)
                            {
                                if (!L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[0],
                                    U.TopViewEdgesIntersected[3], false, dlz))
                                    break;
                                if (!L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[0],
                                    U.TopViewEdgesIntersected[3], false, dlz))
                                    break;
                            }
                            //
                            L.WallSides[3].Segments.Clear();
                            LS = WallIntersector.getMatchingSegment(L, 0, true);
                            LS2 = WallIntersector.getMatchingSegment(L, 2, false);
                            //
                            U.WallSides[3].Segments.Clear();
                            // U's beginning cap is replaced by a single new segment on side 3
                            // running from corner 3 to corner 0.
                            RE1 = new WallSegment(U.WallSides[3],
                                U.TopViewEdgesIntersected[3], U.TopViewEdgesIntersected[0]);
                            // The new cap segment is added to side 3 before InsertWallSegment2 is
                            // called with it. The rebuilt cap is then paired with L's side 0, and
                            // the returned segment with L's side 2.
                            U.WallSides[3].Segments.Add(RE1);
                            next = WallIntersector.InsertWallSegment2(RE1, false);
                            WallIntersector.addWallSegmentMatch(RE1, LS);
                            WallIntersector.addWallSegmentMatch(LS2, next);
                            return true;
                        case IntersectionLocation.End:
                            hit = false;

                            var test0 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[0], L.TopViewEdgesIntersected[1],
                            U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);

                            var test1 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[2], L.TopViewEdgesIntersected[3],
                            U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);

                            if (test0.Type == Intersection2.LineIntersectionType.NoIntersection && test1.Type == Intersection2.LineIntersectionType.NoIntersection)
                            {
                                if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                                {
                                    if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                                    {
                                        hit = true;
                                    }
                                }
                            }

                            if (hit == false)
                            {
                                if (!L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[1],
                                    U.TopViewEdgesIntersected[2], false, dlz))
                                    break;
                                if (!L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[1],
                                    U.TopViewEdgesIntersected[2], false, dlz))
                                    break;
                            }
                            //
                            L.WallSides[3].Segments.Clear();
                            LS = WallIntersector.getMatchingSegment(L, 0, true);
                            LS2 = WallIntersector.getMatchingSegment(L, 2, false);
                            //
                            U.WallSides[1].Segments.Clear();
                            // U's end cap becomes one segment on side 1 from corner 1 to corner 2.
                            LE1 = new WallSegment(U.WallSides[1],
                                U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);
                            U.WallSides[1].Segments.Add(LE1);
                            next = WallIntersector.InsertWallSegment2(LE1, false);
                            // The pairing order matches the Beginning/Beginning branch: the
                            // rebuilt cap first with L's side 0, then L's side 2 with the returned
                            // segment.
                            WallIntersector.addWallSegmentMatch(LE1, LS);
                            WallIntersector.addWallSegmentMatch(LS2, next);
                            return true;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            hit = false;

                            // With F End, L's end corners 1 and 2 are tested instead, here against
                            // U's beginning cap.
                            var test0 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[0], L.TopViewEdgesIntersected[1],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            var test1 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[2], L.TopViewEdgesIntersected[3],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            if (test0.Type == Intersection2.LineIntersectionType.NoIntersection && test1.Type == Intersection2.LineIntersectionType.NoIntersection)
                            {
                                if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                                {
                                    if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                                    {
                                        hit = true;
                                    }
                                }
                            }

                            if (hit == false)
                            {
                                if (!L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[0],
                                    U.TopViewEdgesIntersected[3], false, dlz))
                                    break;
                                if (!L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[0],
                                    U.TopViewEdgesIntersected[3], false, dlz))
                                    break;
                            }
                            //
                            L.WallSides[1].Segments.Clear();
                            LS = WallIntersector.getMatchingSegment(L, 0, false);
                            LS2 = WallIntersector.getMatchingSegment(L, 2, true);
                            //
                            U.WallSides[3].Segments.Clear();
                            RE1 = new WallSegment(U.WallSides[3],
                                U.TopViewEdgesIntersected[3], U.TopViewEdgesIntersected[0]);
                            U.WallSides[3].Segments.Add(RE1);
                            next = WallIntersector.InsertWallSegment2(RE1, false);
                            // For L's end the roles swap: L's side 0 is paired with the segment
                            // returned by InsertWallSegment2, and the rebuilt cap with L's side 2.
                            WallIntersector.addWallSegmentMatch(LS, next);
                            WallIntersector.addWallSegmentMatch(RE1, LS2);
                            return true;
                        case IntersectionLocation.End:
                            hit = false;

                            var test2 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[0], L.TopViewEdgesIntersected[1],
                            U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);

                            var test3 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[2], L.TopViewEdgesIntersected[3],
                            U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);

                            if (test2.Type == Intersection2.LineIntersectionType.NoIntersection && test3.Type == Intersection2.LineIntersectionType.NoIntersection)
                            {
                                if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                                {
                                    if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                                    {
                                        hit = true;
                                    }
                                }
                            }

                            if (hit == false)
                            {
                                if (!L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[1],
                                    U.TopViewEdgesIntersected[2], false, dlz))
                                    break;
                                if (!L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[1],
                                    U.TopViewEdgesIntersected[2], false, dlz))
                                    break;
                            }
                            //
                            L.WallSides[1].Segments.Clear();
                            LS = WallIntersector.getMatchingSegment(L, 0, false);
                            LS2 = WallIntersector.getMatchingSegment(L, 2, true);
                            //
                            U.WallSides[1].Segments.Clear();
                            LE1 = new WallSegment(U.WallSides[1],
                                U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);
                            U.WallSides[1].Segments.Add(LE1);
                            next = WallIntersector.InsertWallSegment2(LE1, false);
                            // The same swapped pairing as in the End/Beginning branch.
                            WallIntersector.addWallSegmentMatch(LS, next);
                            WallIntersector.addWallSegmentMatch(LE1, LS2);
                            return true;
                    }
                    break;
            }
            // Reached for Between and whenever a tested case breaks out; walls of equal thickness
            // return earlier.
            return false;
        }

        /// <summary>
        /// Matches when exactly one of L's end corners lies inside U's outline, tested with
        /// IsPointInside and both flags false. The corner that is inside selects the pairing; both
        /// inside or both outside fall through to false. No cap is emptied. CheckAtSameCenterVertex
        /// runs it in both orders, after the corner and cap tests.
        /// </summary>
        private static bool CheckWallBothEndsAlignment(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            WallSegment LS1 = null;
            WallSegment LS2 = null;
            WallSegment LE1 = null;
            WallSegment LE2 = null;
            WallSegment RS1 = null;
            WallSegment RS2 = null;
            WallSegment RE1 = null;
            WallSegment RE2 = null;
            //
            switch (F)
            {
                case IntersectionLocation.Beginning:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // Corner 0 inside and corner 3 outside: L's side 0 is paired with U's
                            // cap (side 3), and L's cap with U's side 0.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                                {
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, true);
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, true);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(RE2, LS1);
                                    WallIntersector.addWallSegmentMatch(LE2, RS1);
                                    return true;
                                }
                            }
                            // Corner 3 inside and corner 0 outside: L's side 2 is paired with U's
                            // cap, and U's side 2 with L's cap.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                                {
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, false);
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, false);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(LE1, RE2);
                                    WallIntersector.addWallSegmentMatch(RE1, LE2);
                                    return true;
                                }
                            }

                            break;
                        case IntersectionLocation.End:
                            // Against U's end: with corner 0 inside, L's side 0 is paired with U's
                            // end cap (side 1), and L's cap with U's side 2.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                                {
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, true);
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, true);
                                    WallIntersector.addWallSegmentMatch(RS2, LS1);
                                    WallIntersector.addWallSegmentMatch(LE2, RE1);
                                    return true;
                                }
                            }
                            // Corner 3 inside: L's side 2 is paired with U's end cap, and U's side
                            // 0 with L's cap.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                                {
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, false);
                                    LE2 = WallIntersector.getMatchingSegment(L, 3, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, false);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    WallIntersector.addWallSegmentMatch(LE1, RS2);
                                    WallIntersector.addWallSegmentMatch(RS1, LE2);
                                    return true;
                                }
                            }

                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // When F is End, L's end corners 1 and 2 take the place of corners 0
                            // and 3.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                                {
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, false);
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, false);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(LS1, RE2);
                                    WallIntersector.addWallSegmentMatch(RE1, LS2);
                                    return true;
                                }
                            }
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                                {
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, true);
                                    RE2 = WallIntersector.getMatchingSegment(U, 3, true);
                                    WallIntersector.addWallSegmentMatch(LS2, RS1);
                                    WallIntersector.addWallSegmentMatch(RE2, LE1);
                                    return true;
                                }
                            }

                            break;
                        case IntersectionLocation.End:
                            // Both ends, corner 1 inside: L's side 0 is paired with U's end cap,
                            // and U's side 0 with L's end cap.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                                {
                                    LS1 = WallIntersector.getMatchingSegment(L, 0, false);
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    RS1 = WallIntersector.getMatchingSegment(U, 0, false);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    WallIntersector.addWallSegmentMatch(LS1, RS2);
                                    WallIntersector.addWallSegmentMatch(RS1, LS2);
                                    return true;
                                }
                            }
                            // Corner 2 inside: L's end cap is paired with U's side 2, and U's end
                            // cap with L's side 2.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                                {
                                    LS2 = WallIntersector.getMatchingSegment(L, 1, true);
                                    LE1 = WallIntersector.getMatchingSegment(L, 2, true);
                                    RS2 = WallIntersector.getMatchingSegment(U, 1, true);
                                    RE1 = WallIntersector.getMatchingSegment(U, 2, true);
                                    WallIntersector.addWallSegmentMatch(LS2, RE1);
                                    WallIntersector.addWallSegmentMatch(RS2, LE1);
                                    return true;
                                }
                            }

                            break;
                    }
                    break;
            }

            // Also reached for Between on either side.
            return false;
        }

        /// <summary>
        /// Parallel wall ends connecting
        /// </summary>
        private static bool CheckAtSameCenterVertex(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
        {
            // Accepts only walls that run the same way or exactly opposite within dlz. Directions
            // (1,0) and (-1,0) pass; (1,0) and (0,1) return false here and belong to
            // CheckAtSameCenterVertexAngled.
            if (!(wall1.Direction.NearEqual(wall2.Direction, dlz) || wall1.Direction.NearEqual(wall2.Direction.Inverted(), dlz)))
            {
                return false;
            }
            // The first check that returns true ends the cascade, so moving a check changes which
            // pairing is recorded when several would match. Each check calls the segment helpers
            // only on its branch that returns true, so a false from one leaves the segments as the
            // next check found them.
            if (CheckWallEndsOverlapping(wall1, v1, wall2, v2))
            {
                return true;
            }
            // Checks that test the corners of their first wall against the second are run twice,
            // once with the walls swapped.
            if (CheckAtWallEndCornerToCorner(wall1, v1, wall2, v2))
            {
                return true;
            }
            if (CheckAtWallEndCornerToCorner(wall2, v2, wall1, v1))
            {
                return true;
            }
            if (CheckAtWallEndRightSideToCorner(wall1, v1, wall2, v2))
            {
                return true;
            }
            if (CheckAtWallEndRightSideToCorner(wall2, v2, wall1, v1))
            {
                return true;
            }
            // This pair returns false at once for walls of NearEqual thickness.
            if (CheckAtWallEndLeftSideToCorner(wall1, v1, wall2, v2))
            {
                return true;
            }
            if (CheckAtWallEndLeftSideToCorner(wall2, v2, wall1, v1))
            {
                return true;
            }
            if (CheckWallBothEndsAlignment(wall1, v1, wall2, v2))
            {
                return true;
            }
            if (CheckWallBothEndsAlignment(wall2, v2, wall1, v1))
            {
                return true;
            }
            // The same-end check requires NearEqual thickness; the different-end check after it
            // does not.
            if (CheckWallBothEndsIntersectionSameEnd(wall1, v1, wall2, v2))
            {
                return true;
            }
            if (CheckWallBothEndsIntersectionSameEnd(wall2, v2, wall1, v1))
            {
                return true;
            }
            if (CheckWallBothEndsIntersectionDifferentEnd(wall1, v1, wall2, v2))
            {
                return true;
            }
            if (CheckWallBothEndsIntersectionDifferentEnd(wall2, v2, wall1, v1))
            {
                return true;
            }
            // False means no parallel joint was recognised, and both walls keep their segments as
            // they were.
            return false;
        }
        /// <summary>
        /// Non parallel wall ends connecting
        /// </summary>
        private static bool CheckAtSameCenterVertexAngled(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
        {
            // Parallel or opposite walls are refused here; CheckAtSameCenterVertex takes them.
            if (wall1.Direction.NearEqual(wall2.Direction, dlz) || wall1.Direction.NearEqual(wall2.Direction.Inverted(), dlz))
            {
                return false;
            }
            // If either wall meets at its middle, the result of CheckMergeCenterLine is returned
            // as it is.
            if (v1 == IntersectionLocation.Between || v2 == IntersectionLocation.Between)
            {
                return WallIntersector.CheckMergeCenterLine(wall1, v1, wall2, v2);
            }
            else
            {
                // With both walls meeting at an end, CheckAtSameCenterVertexAngled_2 runs and true
                // is returned whatever it did, so every angled end-to-end pair counts as handled.
                WallIntersector.CheckAtSameCenterVertexAngled_2(wall1, v1, wall2, v2);
                return true;
            }
        }
        /// <summary>
        /// Not checked if wall is connected from both ends.
        /// </summary>
        private static bool CheckAtSameCenterPointAndConnection(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
        {
            Poly2List poly2List = new Poly2List();
            poly2List.Add(wall1.TopViewEdgesIntersected);
            poly2List.Add(wall2.TopViewEdgesIntersected);
            
            // only if both connect in mid cases.
            if (v1 == IntersectionLocation.Between && v2 == IntersectionLocation.Between)
            {
                // When both walls meet at their middles, CheckMergeCenterLine alone decides, and
                // its result ends the method.
                return WallIntersector.CheckMergeCenterLine(wall1, v1, wall2, v2);
            }
            //If either wall connects in only end
            if (v1 != IntersectionLocation.Between && v2 == IntersectionLocation.Between)
            {
                // hasConnection stays true only if wall1 has no other wall recorded at location
                // v1. Entries for wall2 itself are skipped by the guid test.
                bool hasConnection = true;

                foreach (IntersectionWall iw in wall1.intersectedWalls)
                {
                    if (iw.WallGuid != wall2.ObjectGuid)
                    {
                        if (iw.Location == v1)
                        {
                            hasConnection = false;
                            break;
                        }
                    }
                }
				// With the end free of other walls, CheckBeginningToMidConnection decides, and its
				// result is final even when false. If another wall sits at that end, the method
				// goes on to the room-divider and vertex checks.
				if(hasConnection)
				{
                	return WallIntersector.CheckBeginningToMidConnection(wall1, v1, wall2, v2);
            	}
			}
            // The mirror of the block above, for wall2's end meeting wall1's middle.
            if (v2 != IntersectionLocation.Between && v1 == IntersectionLocation.Between)
            {
                bool hasConnection = true;

                foreach (IntersectionWall iw in wall2.intersectedWalls)
                {
                    if (iw.WallGuid != wall1.ObjectGuid)
                    {
                        if (iw.Location == v2)
                        {
                            hasConnection = false;
                            break;
                        }
                    }
                }
				if(hasConnection)
				{
                	return WallIntersector.CheckBeginningToMidConnection(wall2, v2, wall1, v1);
            	}
			}
            // The room-divider join is tried only when exactly one of the two walls is a
            // DivideRoomWall, in the order that puts that wall first.
            if (wall1 is DivideRoomWall && !(wall2 is DivideRoomWall) && WallIntersector.CheckDivideRoomWallConnection(wall1, v1, wall2, v2))
            {
                return true;
            }
            if (wall2 is DivideRoomWall && !(wall1 is DivideRoomWall) && WallIntersector.CheckDivideRoomWallConnection(wall2, v2, wall1, v1))
            {
                return true;
            }
            // Last step: parallel or opposite walls go through the parallel cascade, and any other
            // angle goes to CheckAtSameCenterVertexAngled, which sends a remaining Between
            // location to CheckMergeCenterLine.
            if (wall1.Direction.NearEqual(wall2.Direction, dlz) || wall1.Direction.NearEqual(wall2.Direction.Inverted(), dlz))
            {
                return WallIntersector.CheckAtSameCenterVertex(wall1, v1, wall2, v2);
            }
            else
            {
                return WallIntersector.CheckAtSameCenterVertexAngled(wall1, v1, wall2, v2);
            }
        }
        #endregion
        #region free wall ends
        /// <summary>
        /// Not checked if wall is connected from both ends.
        /// </summary>
        private static bool CheckAtSameCenterPointAndLength(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
        {
            // Free-end handling is tried first; the connection checks run only when it returns
            // false.
            if (CheckAtSameCenterPointFreeEnds(wall1, v1, wall2, v2))
            {
                return true;
            }
            return CheckAtSameCenterPointAndConnection(wall1, v1, wall2, v2);
        }
        #endregion
        /// <summary>
        /// True when point lies inside poly and no other point of other does. Points of other that
        /// are NearEqual to point, by the default tolerance rather than dlz, are skipped, so point
        /// may itself be one of other's points. For example, if other's corner (1,1) is the point
        /// and lies inside poly but corner (2,1) is also inside, the result is false.
        /// </summary>
        private static bool IsOnlyPointInside(Vector2 point, Poly2 poly, Poly2 other)
        {
            bool inside = poly.IsPointInside(point, false, false);
            if (inside)
            {
                foreach (Vector2 pt in other.Points)
                {
                    if (!pt.NearEqual(point) && poly.IsPointInside(pt, false, false))
                    {
                        inside = false;
                        break;
                    }
                }
            }
            return inside;
        }
        /// <summary>
        /// Counts every pair of points, one from each polygon, that are NearEqual within dlz, and
        /// succeeds only for a count of exactly one. Two outlines touching at a single corner give
        /// 1 and true; a shared whole edge gives 2 and false; a repeated point in either polygon
        /// adds one per repeat.
        /// </summary>
        private static bool HasSingleCommonPoint(Poly2 poly1, Poly2 poly2)
        {
            int count = 0;
            foreach (Vector2 pt1 in poly1.Points)
            {
                foreach (Vector2 pt2 in poly2.Points)
                {
                    if (pt1.NearEqual(pt2, dlz))
                    {
                        count++;
                    }
                }
            }
            return count == 1;
        }
        /// <summary>
        /// True when corner number corner of other is a point of poly (IsPointOfPoly with true) and
        /// none of other's remaining corners is inside poly (IsPointInside with both flags true).
        /// The loop reads indices 0 to 3, so other is expected to have at least four points.
        /// </summary>
        private static bool IsSingleCornerOnPoly(Poly2 poly, Poly2 other, int corner)
        {
            if (!poly.IsPointOfPoly(other[corner], true))
            {
                return false;
            }
            for (int i = 0; i < 4; i++)
            {
                if (i != corner && poly.IsPointInside(other[i], true, true))
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Tests both directions, each corner of wall2 against wall1's outline and then each corner
        /// of wall1 against wall2's. It does this first on the TopViewEdges outlines and then on
        /// the intersected outlines; the first success returns true.
        /// </summary>
        private static bool TouchesAtOneCorner(BaseWall wall1, BaseWall wall2)
        {
            Poly2 poly1 = new Poly2(wall1.TopViewEdges);
            Poly2 poly2 = new Poly2(wall2.TopViewEdges);
            for (int pass = 0; pass < 2; pass++)
            {
                for (int corner = 0; corner < 4; corner++)
                {
                    if (IsSingleCornerOnPoly(poly1, poly2, corner))
                    {
                        return true;
                    }
                }
                for (int corner = 0; corner < 4; corner++)
                {
                    if (IsSingleCornerOnPoly(poly2, poly1, corner))
                    {
                        return true;
                    }
                }
                // Loads the intersected outlines into the same two polygons for the second pass;
                // after that pass the loop ends and the loaded values go unused.
                poly1.CopyValuesFrom(wall1.TopViewEdgesIntersected);
                poly2.CopyValuesFrom(wall2.TopViewEdgesIntersected);
            }
            return false;
        }
        /// <summary>
        /// Returns the first segment on the side, in list order, that point lies on, with inclusive
        /// passed through to OnLineSegment. Null when the side has no segments or none contains the
        /// point.
        /// </summary>
        private static WallSegment getMatchingSegment(BaseWall w, int side, Vector2 point, bool inclusive)
        {
            foreach (WallSegment ws in w.WallSides[side].Segments)
            {
                 if (point.OnLineSegment(ws.p1, ws.p2, inclusive))
                 {
                    return ws;
                 }
            }
            return null;
        }
        /// <summary>
        /// Finds a segment by its endpoints, p1 NearEqual to p3 and p2 NearEqual to p4 with the
        /// default tolerance, so a segment stored in the opposite direction is not found.
        /// splitSegment uses it to find a neighbour again when the stored reference is no longer in
        /// its owner's list.
        /// </summary>
        private static WallSegment getMatchingSegment(BaseWall w, int side, Vector2 p3, Vector2 p4)
        {
            foreach (WallSegment ws in w.WallSides[side].Segments)
            {
              if (ws.p1.NearEqual(p3) && ws.p2.NearEqual(p4))
              {
                 return ws;
              }
            }
            return null;
        }
        /// <summary>
        /// Intersects line with each segment and returns the first with a Hit of type
        /// LinesAreEqual. Otherwise, ParallelsInside is accepted when inside is true and
        /// AreIntersecting when it is false; other hit types are skipped.
        /// </summary>
        private static WallSegment getMatchingSegment(BaseWall w, int side, Line2 line, bool inside)
        {
            Intersection2.LineIntersectionResult intersectionTwoLines;
            foreach (WallSegment ws in w.WallSides[side].Segments)
            {
                intersectionTwoLines = Intersection2.IntersectionTwoLines(line, ws);
                if (intersectionTwoLines.Hit)
                {
                    if (intersectionTwoLines.Type == Intersection2.LineIntersectionType.LinesAreEqual)
                    {
                        return ws;
                    }
                    else if (inside && intersectionTwoLines.Type == Intersection2.LineIntersectionType.ParallelsInside)
                    {
                        return ws;
                    }
                    else if (!inside && intersectionTwoLines.Type == Intersection2.LineIntersectionType.AreIntersecting)
                    {
                        return ws;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// Accepts only a Hit of type LinesAreEqual. The segment is passed as the first line and
        /// line as the second, the reverse of the other overloads.
        /// </summary>
        private static WallSegment getMatchingSegment(BaseWall w, int side, Line2 line)
        {
            Intersection2.LineIntersectionResult lineIntersectionResult;
            foreach (WallSegment wallsegment in w.WallSides[side].Segments)
            {
                lineIntersectionResult = Intersection2.IntersectionTwoLines((Line2)wallsegment, line);
                if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesAreEqual)
                    return wallsegment;
            }
            return (WallSegment)null;
        }
        /// <summary>
        /// Like the LinesAreEqual-only overload, but it also copies the intersection point into
        /// pnt; pnt keeps its value when null is returned. CheckEndToDivideRoomWall uses this form.
        /// </summary>
        private static WallSegment getMatchingSegment(BaseWall w, int side, Line2 line, ref Vector2 pnt)
        {
            Intersection2.LineIntersectionResult lineIntersectionResult;
            foreach (WallSegment wallsegment in w.WallSides[side].Segments)
            {
                lineIntersectionResult = Intersection2.IntersectionTwoLines(line, (Line2)wallsegment);
                if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesAreEqual)
                {
                    pnt.CopyValuesFrom(lineIntersectionResult.IntersectionPoint);
                    return wallsegment;
                }
            }
            return (WallSegment)null;
        }
        /// <summary>
        /// The same selection as the overload with inside, except that Hit is not checked; the
        /// intersection point of the accepted segment is copied into pnt.
        /// </summary>
        private static WallSegment getMatchingSegment(BaseWall w, int side, Line2 line, bool inside, ref Vector2 pnt)
        {
            Intersection2.LineIntersectionResult lineIntersectionResult;

            foreach (WallSegment wallsegment in w.WallSides[side].Segments)
            {
                lineIntersectionResult = Intersection2.IntersectionTwoLines(line, (Line2)wallsegment);
                if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesAreEqual)
                {
                    pnt.CopyValuesFrom(lineIntersectionResult.IntersectionPoint);
                    return wallsegment;
                }
                if (inside && lineIntersectionResult.Type == Intersection2.LineIntersectionType.ParallelsInside)
                {
                    pnt.CopyValuesFrom(lineIntersectionResult.IntersectionPoint);
                    return wallsegment;
                }
                if (!inside && lineIntersectionResult.Type == Intersection2.LineIntersectionType.AreIntersecting)
                {
                    pnt.CopyValuesFrom(lineIntersectionResult.IntersectionPoint);
                    return wallsegment;
                }
            }
            return (WallSegment)null;
        }
        /// <summary>
        /// Keeps the last segment, in list order, that the line hits as LinesAreEqual with the
        /// point nearer p1 (first true) or p2 (first false); a tie never qualifies. pnt is
        /// overwritten for each such segment, so it ends as the returned segment's point. A segment
        /// from (0,0) to (10,0) hit at (2,0) qualifies for first true (2 &lt; 8), not for false.
        /// Without a match, the first-hit overload is used.
        /// </summary>
        private static WallSegment getMatchingSegment(BaseWall w, int side, Line2 line, ref Vector2 pnt, bool first)
        {
            WallSegment wallsegment1 = (WallSegment)null;
            Intersection2.LineIntersectionResult lineIntersectionResult;
           
            foreach (WallSegment wallsegment2 in w.WallSides[side].Segments)
            {
                lineIntersectionResult = Intersection2.IntersectionTwoLines(line, (Line2)wallsegment2);
                if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesAreEqual)
                {
                    if (first)
                    {
                        if (wallsegment2.p1.GetDistanceTo(lineIntersectionResult.IntersectionPoint) < wallsegment2.p2.GetDistanceTo(lineIntersectionResult.IntersectionPoint))
                        {
                            pnt.CopyValuesFrom(lineIntersectionResult.IntersectionPoint);
                            wallsegment1 = wallsegment2;
                        }
                    }
                    else if (wallsegment2.p2.GetDistanceTo(lineIntersectionResult.IntersectionPoint) < wallsegment2.p1.GetDistanceTo(lineIntersectionResult.IntersectionPoint))
                    {
                        pnt.CopyValuesFrom(lineIntersectionResult.IntersectionPoint);
                        wallsegment1 = wallsegment2;
                    }
                }
            }
            if ((Line2)wallsegment1 != (Line2)null)
                return wallsegment1;
            return WallIntersector.getMatchingSegment(w, side, line, ref pnt);
        }
        /// <summary>
        /// Cuts segment at point into two pieces on the same side and returns the new piece. With
        /// atStart true, the new piece is inserted in front of segment; otherwise it goes directly
        /// after segment. Each neighbour found through segment.Previous and segment.Next is linked
        /// to whichever piece now lies next to it.
        /// </summary>
        private static WallSegment splitSegment(WallSegment segment, Vector2 point, bool atStart)
        {
            WallSegment newSegment = new WallSegment(segment);
            if (atStart)
            {
                // If segment is not in its side list, IndexOf gives -1, and the index is set to 0
                // so that the new piece goes to the front.
                int index = segment.WallSide.Segments.IndexOf(segment);
                if (index < 0)
                {
                    index = 0;
                }
                // The pieces meet at point: newSegment's p2 and segment's p1 are both set to it.
                // Splitting (0,0)-(10,0) at (4,0) leaves segment running from (4,0) to (10,0).
                newSegment.p2.CopyValuesFrom(point);
                segment.p1.CopyValuesFrom(point);
                segment.WallSide.Segments.Insert(index, newSegment);
                WallSegment previousSegment = segment.Previous;
                WallSegment nextSegment;
                if (previousSegment != null)
                {
                    // A neighbour may belong to another wall and may no longer be in its owner's
                    // list. In that case it is looked up again by its endpoints, and linking is
                    // skipped when no match exists.
                    BaseWall owner = previousSegment.WallSide.Owner;
                    int side = (int)previousSegment.WallSide.Location;
                    if (!owner.WallSides[side].Segments.Contains(previousSegment))
                    {
                        previousSegment = WallIntersector.getMatchingSegment(owner, side, previousSegment.p1, previousSegment.p2);
                    }
                }
                if (previousSegment != null)
                {
                    // The previous neighbour now links to the new front piece, and segment keeps
                    // its link to the next one.
                    WallIntersector.linkSegments(previousSegment, newSegment);
                }
                nextSegment = segment.Next;
                if (nextSegment != null)
                {
                    BaseWall owner = nextSegment.WallSide.Owner;
                    int side = (int)nextSegment.WallSide.Location;
                    if (!owner.WallSides[side].Segments.Contains(nextSegment))
                    {
                        nextSegment = WallIntersector.getMatchingSegment(owner, side, nextSegment.p1, nextSegment.p2);
                    }
                }
                if (nextSegment != null)
                {
                    WallIntersector.linkSegments(segment, nextSegment);
                }
            }
            else
            {
                // The new piece is inserted directly after segment; if segment is absent, IndexOf
                // gives -1 and the insert position becomes 0.
                int index = segment.WallSide.Segments.IndexOf(segment);
                // Here segment keeps the front part and now ends at point, while newSegment starts
                // at point.
                newSegment.p1.CopyValuesFrom(point);
                segment.p2.CopyValuesFrom(point);
                segment.WallSide.Segments.Insert(index + 1, newSegment);
                WallSegment nextSegment = segment.Next;
                WallSegment previousSegment;
                if (nextSegment != null)
                {
                    BaseWall owner = nextSegment.WallSide.Owner;
                    int side = (int)nextSegment.WallSide.Location;
                    if (!owner.WallSides[side].Segments.Contains(nextSegment))
                    {
                        nextSegment = WallIntersector.getMatchingSegment(owner, side, nextSegment.p1, nextSegment.p2);
                    }
                }
                if (nextSegment != null)
                {
                    // The next neighbour now follows the new back piece; the previous neighbour is
                    // checked the same way and relinked to segment.
                    WallIntersector.linkSegments(newSegment, nextSegment);
                }
                previousSegment = segment.Previous;
                if (previousSegment != null)
                {
                    BaseWall owner = previousSegment.WallSide.Owner;
                    int side = (int)previousSegment.WallSide.Location;
                    if (!owner.WallSides[side].Segments.Contains(previousSegment))
                    {
                        previousSegment = WallIntersector.getMatchingSegment(owner, side, previousSegment.p1, previousSegment.p2);
                    }
                }
                if (previousSegment != null)
                {
                    WallIntersector.linkSegments(previousSegment, segment);
                }
            }
            return newSegment;
        }
        /// <summary>
        /// Wall end connecting to the middle of a room dividing wall.
        /// </summary>
        private static bool CheckEndToDivideRoomWall(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
        {
            // Only an end of wall1 meeting the middle of wall2 qualifies, and wall2 must be a
            // DivideRoomWall; every other combination returns false without changes.
            if (v2 != IntersectionLocation.Between)
            {
                return false;
            }
            if (v1 == IntersectionLocation.Between)
            {
                return false;
            }
            if (!(wall2 is DivideRoomWall))
            {
                return false;
            }
            // The center-line copies serve only to ask on which side of wall2's center line the
            // far end of wall1 lies.
            Line2 centerLine1 = new Line2(wall1.CenterLine);
            Line2 centerLine2 = new Line2(wall2.CenterLine);
            WallSegment endSegment0 = null;
            WallSegment endSegment2 = null;
            WallSegment hitSide0First = null;
            WallSegment hitSide0Second = null;
            WallSegment hitSide2First = null;
            WallSegment hitSide2Second = null;
            // These receive, through ref, the points where wall1's side segments meet wall2's
            // side; each is written only when a segment is found.
            Vector2 point0 = new Vector2();
            Vector2 point2 = new Vector2();
            switch (v1)
            {
                case IntersectionLocation.Beginning:
                    // For a beginning join, the far end of wall1 is centerLine1.p2. When it lies
                    // on the left of wall2's center line, wall1's sides are matched against
                    // wall2's side 2, otherwise against side 0.
                    if (centerLine2.OnLeftSide(centerLine1.p2))
                    {
                        endSegment0 = WallIntersector.getSideSegment(wall1, 0, true);
                        endSegment2 = WallIntersector.getSideSegment(wall1, 2, false);
                        hitSide2First = WallIntersector.getMatchingSegment(wall2, 2, endSegment0, ref point0);
                        hitSide2Second = WallIntersector.getMatchingSegment(wall2, 2, endSegment2, ref point2);
                        // Both of wall1's sides must find a segment on wall2 before anything
                        // changes; otherwise nothing is emptied.
                        if (hitSide2First != null && hitSide2Second != null)
                        {
                            // wall1's beginning cap (side 3) is emptied only once both matches are
                            // known.
                            wall1.WallSides[3].Segments.Clear();
                            // When both sides of wall1 hit the same segment of wall2, a copy with
                            // the same endpoints is inserted in front of it and linked after its
                            // previous neighbour. The copy is paired with wall1's side 0 at point0
                            // and the original with side 2 at point2, so each side of wall1 gets
                            // its own partner.
                            if (ReferenceEquals(hitSide2First, hitSide2Second))
                            {
                                WallSegment newSegment = new WallSegment(hitSide2First.WallSide, hitSide2First.p1, hitSide2First.p2);
                                hitSide2First.WallSide.Segments.Insert(hitSide2First.WallSide.Segments.IndexOf(hitSide2First), newSegment);
                                WallIntersector.linkSegments(hitSide2First.Previous, newSegment);
                                WallIntersector.addWallSegmentMatch(newSegment, endSegment0, point0);
                                WallIntersector.addWallSegmentMatch(endSegment2, hitSide2First, point2);
                            }
                            else
                            {
                                // Different segments: wall2's first hit is paired with wall1's
                                // side 0 at point0, and wall1's side 2 with the second hit at
                                // point2.
                                WallIntersector.addWallSegmentMatch(hitSide2First, endSegment0, point0);
                                WallIntersector.addWallSegmentMatch(endSegment2, hitSide2Second, point2);
                            }
                            return true;
                        }
                    }
                    // Only one of these two blocks can run for a given far end. If the chosen side
                    // finds no match, the other side is not tried and the method returns false.
                    if (!centerLine2.OnLeftSide(centerLine1.p2))
                    {
                        endSegment0 = WallIntersector.getSideSegment(wall1, 0, true);
                        endSegment2 = WallIntersector.getSideSegment(wall1, 2, false);
                        hitSide0First = WallIntersector.getMatchingSegment(wall2, 0, endSegment0, ref point0);
                        hitSide0Second = WallIntersector.getMatchingSegment(wall2, 0, endSegment2, ref point2);
                        if (hitSide0First != null && hitSide0Second != null)
                        {
                            wall1.WallSides[3].Segments.Clear();
                            if (ReferenceEquals(hitSide0First, hitSide0Second))
                            {
                                WallSegment newSegment = new WallSegment(hitSide0First.WallSide, hitSide0First.p1, hitSide0First.p2);
                                hitSide0First.WallSide.Segments.Insert(hitSide0First.WallSide.Segments.IndexOf(hitSide0First), newSegment);
                                WallIntersector.linkSegments(hitSide0First.Previous, newSegment);
                                WallIntersector.addWallSegmentMatch(newSegment, endSegment0, point0);
                                WallIntersector.addWallSegmentMatch(endSegment2, hitSide0First, point2);
                            }
                            else
                            {
                                WallIntersector.addWallSegmentMatch(hitSide0First, endSegment0, point0);
                                WallIntersector.addWallSegmentMatch(endSegment2, hitSide0Second, point2);
                            }
                            return true;
                        }
                    }
                    break;
                case IntersectionLocation.End:
                    // For an end join, the far end is centerLine1.p1, and getSideSegment's flags
                    // are swapped compared with the beginning branch.
                    if (centerLine2.OnLeftSide(centerLine1.p1))
                    {
                        endSegment0 = WallIntersector.getSideSegment(wall1, 0, false);
                        endSegment2 = WallIntersector.getSideSegment(wall1, 2, true);
                        hitSide2First = WallIntersector.getMatchingSegment(wall2, 2, endSegment0, ref point0);
                        hitSide2Second = WallIntersector.getMatchingSegment(wall2, 2, endSegment2, ref point2);
                        if (hitSide2First != null && hitSide2Second != null)
                        {
                            // wall1's end cap (side 1) is emptied.
                            wall1.WallSides[1].Segments.Clear();
                            if (ReferenceEquals(hitSide2First, hitSide2Second))
                            {
                                // The roles swap relative to the beginning branch: the inserted
                                // copy is paired with wall1's side 2 at point2, and the original
                                // with side 0 at point0.
                                WallSegment newSegment = new WallSegment(hitSide2First.WallSide, hitSide2First.p1, hitSide2First.p2);
                                hitSide2First.WallSide.Segments.Insert(hitSide2First.WallSide.Segments.IndexOf(hitSide2First), newSegment);
                                WallIntersector.linkSegments(hitSide2First.Previous, newSegment);
                                WallIntersector.addWallSegmentMatch(newSegment, endSegment2, point2);
                                WallIntersector.addWallSegmentMatch(endSegment0, hitSide2First, point0);
                            }
                            else
                            {
                                // hitSide2First, found from wall1's side 0, is paired with wall1's
                                // side 2 at point2, and side 0 with hitSide2Second at point0.
                                WallIntersector.addWallSegmentMatch(hitSide2First, endSegment2, point2);
                                WallIntersector.addWallSegmentMatch(endSegment0, hitSide2Second, point0);
                            }
                            return true;
                        }
                    }
                    if (!centerLine2.OnLeftSide(centerLine1.p1))
                    {
                        endSegment0 = WallIntersector.getSideSegment(wall1, 0, false);
                        endSegment2 = WallIntersector.getSideSegment(wall1, 2, true);
                        hitSide0First = WallIntersector.getMatchingSegment(wall2, 0, endSegment0, ref point0);
                        hitSide0Second = WallIntersector.getMatchingSegment(wall2, 0, endSegment2, ref point2);
                        if (hitSide0First != null && hitSide0Second != null)
                        {
                            wall1.WallSides[1].Segments.Clear();
                            if (ReferenceEquals(hitSide0First, hitSide0Second))
                            {
                                WallSegment newSegment = new WallSegment(hitSide0First.WallSide, hitSide0First.p1, hitSide0First.p2);
                                hitSide0First.WallSide.Segments.Insert(hitSide0First.WallSide.Segments.IndexOf(hitSide0First), newSegment);
                                WallIntersector.linkSegments(hitSide0First.Previous, newSegment);
                                WallIntersector.addWallSegmentMatch(newSegment, endSegment2, point2);
                                WallIntersector.addWallSegmentMatch(endSegment0, hitSide0First, point0);
                            }
                            else
                            {
                                // The same pairing as on wall2's side 2, now using the hits on
                                // wall2's side 0.
                                WallIntersector.addWallSegmentMatch(hitSide0First, endSegment2, point2);
                                WallIntersector.addWallSegmentMatch(endSegment0, hitSide0Second, point0);
                            }
                            return true;
                        }
                    }
                    break;
            }
            // Returned for any other combination of locations, and when the chosen side of wall2
            // offers no match for both of wall1's sides.
            return false;
        }
    }
}
