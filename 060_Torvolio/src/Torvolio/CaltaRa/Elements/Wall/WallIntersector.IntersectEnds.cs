/*
 * Joins the top-view outlines of two walls where an end of one wall meets an end of the other,
 * with one routine for each kind of meeting. Each routine switches on which end of each wall is
 * involved, Beginning or End. It then fetches side segments through dmm (and, in IntersectEnds,
 * first through dml) and aligns them with dmp. The alignment point is a computed line
 * intersection, a segment's own endpoint, or no point at all. Finally it empties the segment lists
 * of the sides the joint no longer uses. IntersectTouchingEnds, IntersectOverlappingEnds and
 * IntersectCoincidentEnds each test one corner condition first and return false without clearing
 * any side list when it fails, while IntersectEnds returns nothing and acts on whatever pair it
 * receives.
 */
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Handles the general end-to-end joint. For each of the four Beginning/End combinations it
        /// first tries two shape tests, the ㄚ form and the inverted V form, and otherwise falls
        /// through to the normal form. Each shape test checks whether two corners of one wall
        /// coincide with the two corners at the other wall's joined end. The normal form intersects
        /// two pairs of sides, one on each face of the joint. Only Beginning and End values do
        /// anything; any other location leaves both walls as they were.
        /// </summary>
        private static void IntersectEnds(BaseWall wall1, IntersectionLocation location1, BaseWall wall2, IntersectionLocation location2)
        {
            // When both walls are DivideRoomWall, both shape tests are skipped and the joint
            // always goes through the normal form, even if their corners coincide.
            var isVDivideWallToVDivideWallRelation = wall1 is DivideRoomWall && wall2 is DivideRoomWall;
            // Each branch fills exactly four of these slots; the others stay null and are never
            // read in that branch.
            WallSegment seg1 = null, seg2 = null, seg3 = null, seg4 = null, seg5 = null, seg6 = null, seg7 = null, seg8 = null;
            // Holds the latest line-intersection result. Hit tells whether IntersectionPoint is
            // used, and the result is overwritten for the second side pair.
            Intersection2.LineIntersectionResult rst;

            // tb1 and tb2 gate the dmj calls for wall1's and wall2's segment respectively; each
            // branch assigns them inside its dml-to-dmm fallback, and dmj runs only for a flag
            // that is true.
            var tb1 = false;
            var tb2 = false;

            // The outer switch picks wall1's joined end and the inner switch picks wall2's. All
            // four branches repeat the same three steps (ㄚ test, inverted V test, normal form)
            // with different corner and side indices.
            switch (location1)
            {
                case IntersectionLocation.Beginning:
                    switch (location2)
                    {
                        // Both walls meet at their beginnings. In the normal form below the sides
                        // pair crosswise: wall1 side 0 with wall2 side 2, and wall1 side 2 with
                        // wall2 side 0.
                        case IntersectionLocation.Beginning:
                            // 處理 ㄚ 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // Passes when wall1's corners 0 and 1 sit on wall2's beginning
                                // corners 3 and 0, or wall1's corners 2 and 3 sit on wall2's
                                // corners 0 and 3. Example: wall1 corner 0 at (0,0) and corner 1
                                // at (4,0), with wall2 corner 3 at (0,0) and corner 0 at (4,0),
                                // satisfies the first clause.
                                if ((wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[3]) &&
                                    wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[0])) ||
                                    (wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[0]) &&
                                    wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[3])))
                                {
                                    // wall1's sides 3 and 1 are joined to wall2's sides 2 and 0.
                                    // The join points come from the fetched segments themselves
                                    // (seg4.p1 and seg2.p2), not from a line intersection.
                                    seg4 = dmm(wall1, 3, true);
                                    seg8 = dmm(wall2, 2, false);
                                    // dmp receives wall2's segment first here but wall1's first at
                                    // the next join; the argument order is specific to each call
                                    // across the branches.
                                    dmp(seg8, seg4, seg4.p1);
                                    seg2 = dmm(wall1, 1, false);
                                    seg5 = dmm(wall2, 0, true);
                                    dmp(seg2, seg5, seg2.p2);
                                    // The ㄚ form empties wall1's side 2 and wall2's side 3 and
                                    // returns at once, so the normal form never runs for this
                                    // joint.
                                    wall1.WallSides[2].Segments.Clear();
                                    wall2.WallSides[3].Segments.Clear();
                                    return;
                                }
                            }
                            // 處理倒 V 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // Same test with the roles swapped: wall2's corners 0 and 1, or 2
                                // and 3, sit on wall1's beginning corners 3 and 0. It is reached
                                // only when the ㄚ test failed.
                                if ((wall2.TopViewEdgesIntersected[0].NearEqual(wall1.TopViewEdgesIntersected[3]) &&
                                    wall2.TopViewEdgesIntersected[1].NearEqual(wall1.TopViewEdgesIntersected[0])) ||
                                    (wall2.TopViewEdgesIntersected[2].NearEqual(wall1.TopViewEdgesIntersected[0]) &&
                                    wall2.TopViewEdgesIntersected[3].NearEqual(wall1.TopViewEdgesIntersected[3])))
                                {
                                    // wall1's sides 0 and 2 are joined to wall2's sides 1 and 3,
                                    // using wall2's own endpoints seg6.p2 and seg7.p1 as join
                                    // points.
                                    seg1 = dmm(wall1, 0, true);
                                    seg6 = dmm(wall2, 1, false);
                                    dmp(seg6, seg1, seg6.p2);
                                    seg3 = dmm(wall1, 2, false);
                                    seg7 = dmm(wall2, 3, true);
                                    dmp(seg3, seg7, seg7.p1);
                                    // The cleanup mirrors the ㄚ form: wall1 loses side 3 and wall2
                                    // loses side 2.
                                    wall1.WallSides[3].Segments.Clear();
                                    wall2.WallSides[2].Segments.Clear();
                                    return;
                                }
                            }
                            // 正常形式處理
                            tb1 = false;
                            tb2 = false;
                            // Each side is first requested from dml. On null, dmm supplies it
                            // instead, and the flag is raised so that dmj is called for that
                            // segment once the join step is done.
                            seg1 = dml(wall1, 0, true);
                            if (seg1 == null)
                            {
                                seg1 = dmm(wall1, 0, true);
                                tb1 = true;
                            }
                            seg4 = dml(wall2, 2, false);
                            if (seg4 == null)
                            {
                                seg4 = dmm(wall2, 2, false);
                                tb2 = true;
                            }
                            // Intersects wall1's side 0 with wall2's side 2. When Hit is false,
                            // dmp is skipped and both segments stay as fetched, but the cleanup
                            // below still runs.
                            rst = Intersection2.IntersectionTwoLines(seg1, seg4);
                            if (rst.Hit) { dmp(seg4, seg1, rst.IntersectionPoint); }
                            // dmj runs after dmp has had its turn and gets the same wall, side
                            // index and flag that produced the fallback segment.
                            if (tb1) { dmj(seg1, wall1, 0, true); }
                            if (tb2) { dmj(seg4, wall2, 2, false); }
                            // The flags are reset before the second pair, so a fallback on the
                            // first pair cannot trigger dmj for the second.
                            tb1 = false;
                            tb2 = false;
                            seg3 = dml(wall1, 2, false);
                            if (seg3 == null)
                            {
                                seg3 = dmm(wall1, 2, false);
                                tb1 = true;
                            }
                            seg5 = dml(wall2, 0, true);
                            if (seg5 == null)
                            {
                                seg5 = dmm(wall2, 0, true);
                                tb2 = true;
                            }
                            // Second pair: wall1 side 2 against wall2 side 0. Here dmp takes
                            // wall1's segment first, the reverse of the first pair.
                            rst = Intersection2.IntersectionTwoLines(seg3, seg5);
                            if (rst.Hit) { dmp(seg3, seg5, rst.IntersectionPoint); }
                            if (tb1) { dmj(seg3, wall1, 2, false); }
                            if (tb2) { dmj(seg5, wall2, 0, true); }
                            // 清除剩餘
                            wall1.WallSides[3].Segments.Clear();
                            wall2.WallSides[3].Segments.Clear();
                            return;
                        // wall1's beginning meets wall2's end. The normal form pairs like-numbered
                        // sides (0 with 0, 2 with 2) and clears wall1 side 3 and wall2 side 1.
                        case IntersectionLocation.End:
                            // 處理 ㄚ 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // ㄚ test for this combination: wall1's corners 0 and 1, or 3 and
                                // 2, sit on wall2's end corners 1 and 2.
                                if ((wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[1]) &&
                                    wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[2])) ||
                                    (wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[1]) &&
                                    wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[2])))
                                {
                                    // These are the same joins as the Beginning/Beginning ㄚ form,
                                    // but wall2's side 0 now takes flag false and side 2 takes
                                    // flag true, the flags used for an End joint throughout this
                                    // class.
                                    seg4 = dmm(wall1, 3, true);
                                    seg5 = dmm(wall2, 0, false);
                                    dmp(seg5, seg4, seg4.p1);
                                    seg2 = dmm(wall1, 1, false);
                                    seg8 = dmm(wall2, 2, true);
                                    dmp(seg2, seg8, seg2.p2);
                                    // wall1 loses side 2 and wall2 loses its end side 1.
                                    wall1.WallSides[2].Segments.Clear();
                                    wall2.WallSides[1].Segments.Clear();
                                    return;
                                }
                            }
                            // 處理倒 V 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // Inverted V test: wall2's corners 3 and 2, or 0 and 1, sit on
                                // wall1's beginning corners 0 and 3.
                                if ((wall2.TopViewEdgesIntersected[3].NearEqual(wall1.TopViewEdgesIntersected[0]) &&
                                    wall2.TopViewEdgesIntersected[2].NearEqual(wall1.TopViewEdgesIntersected[3])) ||
                                    (wall2.TopViewEdgesIntersected[0].NearEqual(wall1.TopViewEdgesIntersected[0]) &&
                                    wall2.TopViewEdgesIntersected[1].NearEqual(wall1.TopViewEdgesIntersected[3])))
                                {
                                    // wall1's sides 0 and 2 are joined to wall2's sides 3 and 1 at
                                    // wall2's endpoints seg6.p2 and seg7.p1. Afterwards wall1
                                    // loses side 3 and wall2 loses side 0.
                                    seg1 = dmm(wall1, 0, true);
                                    seg6 = dmm(wall2, 3, false);
                                    dmp(seg6, seg1, seg6.p2);
                                    seg3 = dmm(wall1, 2, false);
                                    seg7 = dmm(wall2, 1, true);
                                    dmp(seg3, seg7, seg7.p1);
                                    wall1.WallSides[3].Segments.Clear();
                                    wall2.WallSides[0].Segments.Clear();
                                    return;
                                }
                            }
                            // 正常形式處理
                            tb1 = false;
                            tb2 = false;
                            // The normal form here pairs wall1 side 0 with wall2 side 0, both
                            // flagged as their own end requires (true for a Beginning, false for
                            // an End).
                            seg1 = dml(wall1, 0, true);
                            if (seg1 == null)
                            {
                                seg1 = dmm(wall1, 0, true);
                                tb1 = true;
                            }
                            seg5 = dml(wall2, 0, false);
                            if (seg5 == null)
                            {
                                seg5 = dmm(wall2, 0, false);
                                tb2 = true;
                            }
                            rst = Intersection2.IntersectionTwoLines(seg1, seg5);
                            if (rst.Hit) { dmp(seg5, seg1, rst.IntersectionPoint); }
                            if (tb1) { dmj(seg1, wall1, 0, true); }
                            if (tb2) { dmj(seg5, wall2, 0, false); }
                            tb1 = false;
                            tb2 = false;
                            seg3 = dml(wall1, 2, false);
                            if (seg3 == null)
                            {
                                seg3 = dmm(wall1, 2, false);
                                tb1 = true;
                            }
                            // Second pair: wall1 side 2 (false) with wall2 side 2 (true). This
                            // time dmp receives wall1's segment first.
                            seg4 = dml(wall2, 2, true);
                            if (seg4 == null)
                            {
                                seg4 = dmm(wall2, 2, true);
                                tb2 = true;
                            }
                            rst = Intersection2.IntersectionTwoLines(seg3, seg4);
                            if (rst.Hit) { dmp(seg3, seg4, rst.IntersectionPoint); }
                            if (tb1) { dmj(seg3, wall1, 2, false); }
                            if (tb2) { dmj(seg4, wall2, 2, true); }
                            wall1.WallSides[3].Segments.Clear();
                            wall2.WallSides[1].Segments.Clear();
                            // This branch leaves with break rather than return; the outer break
                            // and the final return give the same outcome.
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (location2)
                    {
                        // wall1's end meets wall2's beginning. Like-numbered sides pair in the
                        // normal form, and the cleared sides are wall1's side 1 and wall2's side
                        // 3.
                        case IntersectionLocation.Beginning:
                            // 處理 ㄚ 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // ㄚ test: wall1's corners 3 and 2, or 0 and 1, sit on wall2's
                                // beginning corners 0 and 3.
                                if ((wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[0]) &&
                                    wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[3])) ||
                                    (wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[0]) &&
                                    wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[3])))
                                {
                                    // At an End joint, wall1's side 3 is fetched with false and
                                    // side 1 with true, the reverse of the Beginning branches.
                                    seg4 = dmm(wall1, 3, false);
                                    seg5 = dmm(wall2, 0, true);
                                    dmp(seg4, seg5, seg4.p2);
                                    seg2 = dmm(wall1, 1, true);
                                    seg7 = dmm(wall2, 2, false);
                                    dmp(seg7, seg2, seg2.p1);
                                    // wall1 loses side 0 and wall2 loses its beginning side 3.
                                    wall1.WallSides[0].Segments.Clear();
                                    wall2.WallSides[3].Segments.Clear();
                                    return;
                                }
                            }
                            // 處理倒 V 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // Inverted V test: wall2's corners 0 and 1, or 3 and 2, sit on
                                // wall1's end corners 1 and 2.
                                if ((wall2.TopViewEdgesIntersected[0].NearEqual(wall1.TopViewEdgesIntersected[1]) &&
                                    wall2.TopViewEdgesIntersected[1].NearEqual(wall1.TopViewEdgesIntersected[2])) ||
                                    (wall2.TopViewEdgesIntersected[3].NearEqual(wall1.TopViewEdgesIntersected[1]) &&
                                    wall2.TopViewEdgesIntersected[2].NearEqual(wall1.TopViewEdgesIntersected[2])))
                                {
                                    // wall1's sides 0 and 2 join wall2's sides 3 and 1, with
                                    // wall2's endpoints seg8.p1 and seg6.p2 as the join points.
                                    seg1 = dmm(wall1, 0, false);
                                    seg8 = dmm(wall2, 3, true);
                                    dmp(seg1, seg8, seg8.p1);
                                    seg3 = dmm(wall1, 2, true);
                                    seg6 = dmm(wall2, 1, false);
                                    dmp(seg6, seg3, seg6.p2);
                                    wall1.WallSides[1].Segments.Clear();
                                    wall2.WallSides[2].Segments.Clear();
                                    return;
                                }
                            }
                            // 正常形式處理
                            tb1 = false;
                            tb2 = false;
                            // wall1 side 0 is requested with false (its End) and wall2 side 0 with
                            // true (its Beginning).
                            seg1 = dml(wall1, 0, false);
                            if (seg1 == null)
                            {
                                seg1 = dmm(wall1, 0, false);
                                tb1 = false;
                            }
                            seg4 = dml(wall2, 0, true);
                            if (seg4 == null)
                            {
                                seg4 = dmm(wall2, 0, true);
                                tb2 = false;
                            }
                            rst = Intersection2.IntersectionTwoLines(seg1, seg4);
                            // In this branch dmp takes wall1's segment first for the first pair
                            // and wall2's first for the second.
                            if (rst.Hit) { dmp(seg1, seg4, rst.IntersectionPoint); }
                            if (tb1) { dmj(seg1, wall1, 0, true); }
                            if (tb2) { dmj(seg4, wall2, 0, false); }
                            tb1 = false;
                            tb2 = false;
                            // Second pair: wall1 side 2 (true) with wall2 side 2 (false). A dmm
                            // fallback here raises its flag, so dmj follows the join for that
                            // segment.
                            seg3 = dml(wall1, 2, true);
                            if (seg3 == null)
                            {
                                seg3 = dmm(wall1, 2, true);
                                tb1 = true;
                            }
                            seg6 = dml(wall2, 2, false);
                            if (seg6 == null)
                            {
                                seg6 = dmm(wall2, 2, false);
                                tb2 = true;
                            }
                            rst = Intersection2.IntersectionTwoLines(seg3, seg6);
                            if (rst.Hit) { dmp(seg6, seg3, rst.IntersectionPoint); }
                            if (tb1) { dmj(seg3, wall1, 2, true); }
                            if (tb2) { dmj(seg6, wall2, 2, false); }
                            // The cleanup removes wall1's end side 1 and wall2's beginning side 3.
                            wall1.WallSides[1].Segments.Clear();
                            wall2.WallSides[3].Segments.Clear();
                            return;
                        // Both ends meet. The sides pair crosswise again (0 with 2, 2 with 0), and
                        // both walls lose side 1 in the normal form.
                        case IntersectionLocation.End:
                            // 處理 ㄚ 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // ㄚ test: wall1's corners 2 and 3, or 1 and 0, sit on wall2's end
                                // corners 1 and 2.
                                if ((wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[1]) &&
                                    wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[2])) ||
                                    (wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[2]) &&
                                    wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[1])))
                                {
                                    // wall1's sides 1 and 3 are joined to wall2's sides 0 and 2 at
                                    // wall1's endpoints seg2.p1 and seg4.p2. Then wall1 loses side
                                    // 0 and wall2 loses side 1.
                                    seg2 = dmm(wall1, 1, true);
                                    seg5 = dmm(wall2, 0, false);
                                    dmp(seg5, seg2, seg2.p1);
                                    seg4 = dmm(wall1, 3, false);
                                    seg6 = dmm(wall2, 2, true);
                                    dmp(seg4, seg6, seg4.p2);
                                    wall1.WallSides[0].Segments.Clear();
                                    wall2.WallSides[1].Segments.Clear();
                                    return;
                                }
                            }
                            // 處理倒 V 形式
                            if (!isVDivideWallToVDivideWallRelation)
                            {
                                // Inverted V test: wall2's corners 2 and 3, or 0 and 1, sit on
                                // wall1's end corners 1 and 2.
                                if ((wall2.TopViewEdgesIntersected[2].NearEqual(wall1.TopViewEdgesIntersected[1]) &&
                                    wall2.TopViewEdgesIntersected[3].NearEqual(wall1.TopViewEdgesIntersected[2])) ||
                                    (wall2.TopViewEdgesIntersected[0].NearEqual(wall1.TopViewEdgesIntersected[2]) &&
                                    wall2.TopViewEdgesIntersected[1].NearEqual(wall1.TopViewEdgesIntersected[1])))
                                {
                                    // wall1's sides 0 and 2 join wall2's sides 1 and 3 at wall2's
                                    // endpoints seg6.p1 and seg8.p2. Then wall1 loses side 1 and
                                    // wall2 loses side 0.
                                    seg1 = dmm(wall1, 0, false);
                                    seg6 = dmm(wall2, 1, true);
                                    dmp(seg1, seg6, seg6.p1);
                                    seg3 = dmm(wall1, 2, true);
                                    seg8 = dmm(wall2, 3, false);
                                    dmp(seg8, seg3, seg8.p2);
                                    wall1.WallSides[1].Segments.Clear();
                                    wall2.WallSides[0].Segments.Clear();
                                    return;
                                }
                            }
                            // 正常形式處理
                            tb1 = false;
                            tb2 = false;
                            // First pair: wall1 side 0 with wall2 side 2, each taken with the
                            // End-joint flag for its index (false for side 0, true for side 2).
                            seg1 = dml(wall1, 0, false);
                            if (seg1 == null)
                            {
                                seg1 = dmm(wall1, 0, false);
                                tb1 = false;
                            }
                            seg6 = dml(wall2, 2, true);
                            if (seg6 == null)
                            {
                                seg6 = dmm(wall2, 2, true);
                                tb2 = false;
                            }
                            rst = Intersection2.IntersectionTwoLines(seg1, seg6);
                            if (rst.Hit) { dmp(seg1, seg6, rst.IntersectionPoint); }
                            if (tb1) { dmj(seg1, wall1, 0, false); }
                            if (tb2) { dmj(seg6, wall2, 2, true); }
                            tb1 = false;
                            tb2 = false;
                            // Second pair: wall1 side 2 (true) with wall2 side 0 (false). dmp
                            // receives wall2's segment first.
                            seg3 = dml(wall1, 2, true);
                            if (seg3 == null)
                            {
                                seg3 = dmm(wall1, 2, true);
                                tb1 = false;
                            }
                            seg5 = dml(wall2, 0, false);
                            if (seg5 == null)
                            {
                                seg5 = dmm(wall2, 0, false);
                                tb2 = false;
                            }
                            rst = Intersection2.IntersectionTwoLines(seg3, seg5);
                            if (rst.Hit) { dmp(seg5, seg3, rst.IntersectionPoint); }
                            if (tb1) { dmj(seg3, wall1, 2, true); }
                            if (tb2) { dmj(seg5, wall2, 0, false); }
                            // Both walls lose their end side 1.
                            wall1.WallSides[1].Segments.Clear();
                            wall2.WallSides[1].Segments.Clear();
                            return;
                    }
                    // Reached only when location2 is neither Beginning nor End.
                    break;
            }
            // Reached after the Beginning/End normal form, or when a location matches no case.
            return;
        }
        /// <summary>
        /// Handles ends that touch at a corner. It succeeds when any corner at wall1's joined end
        /// coincides with any corner at wall2's joined end; all four pairings are checked. On
        /// success it clears both joined end sides, then intersects the same side pairs as the
        /// normal form of IntersectEnds, always through dmm with no dml fallback or dmj, and
        /// returns true.
        /// </summary>
        private static bool IntersectTouchingEnds(BaseWall wall1, IntersectionLocation location1, BaseWall wall2, IntersectionLocation location2)
        {
            WallSegment seg1 = null, seg2 = null, seg3 = null, seg4 = null;
            Intersection2.LineIntersectionResult rst;

            switch (location1)
            {
                case IntersectionLocation.Beginning:
                    switch (location2)
                    {
                        case IntersectionLocation.Beginning:
                            // Example: if wall1's corner 3 and wall2's corner 0 both sit at (5,0)
                            // while every other pair is apart, the second test passes and the
                            // joint counts as touching.
                            if (wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[3]) ||
                                wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[0]) ||
                                wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[0]) ||
                                wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[3]))
                            {
                                // Unlike IntersectEnds, the end sides are cleared before any join
                                // is computed.
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                seg1 = dmm(wall1, 0, true);
                                seg4 = dmm(wall2, 2, false);
                                // A miss (Hit false) leaves that pair unjoined, yet the method
                                // still returns true once the corner test has passed.
                                rst = Intersection2.IntersectionTwoLines(seg1, seg4);
                                if (rst.Hit) { dmp(seg4, seg1, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, false);
                                seg3 = dmm(wall2, 0, true);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg3);
                                if (rst.Hit) { dmp(seg2, seg3, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // wall1's beginning corners 0 and 3 are checked against wall2's end
                            // corners 1 and 2 in all four pairings.
                            if (wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[1]) ||
                                wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[2]) ||
                                wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[2]) ||
                                wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[1]))
                            {
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                // Like-numbered sides pair here, matching the Beginning/End normal
                                // form of IntersectEnds.
                                seg1 = dmm(wall1, 0, true);
                                seg3 = dmm(wall2, 0, false);
                                rst = Intersection2.IntersectionTwoLines(seg1, seg3);
                                if (rst.Hit) { dmp(seg3, seg1, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, false);
                                seg4 = dmm(wall2, 2, true);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg4);
                                if (rst.Hit) { dmp(seg2, seg4, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (location2)
                    {
                        case IntersectionLocation.Beginning:
                            // wall1's end corners 1 and 2 are checked against wall2's beginning
                            // corners 0 and 3.
                            if (wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[0]) ||
                                wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[3]) ||
                                wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[3]) ||
                                wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[0]))
                            {
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                // wall1 side 0 is taken with false and wall2 side 0 with true. dmp
                                // receives wall1's segment first.
                                seg1 = dmm(wall1, 0, false);
                                seg3 = dmm(wall2, 0, true);
                                rst = Intersection2.IntersectionTwoLines(seg1, seg3);
                                if (rst.Hit) { dmp(seg1, seg3, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, true);
                                seg4 = dmm(wall2, 2, false);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg4);
                                if (rst.Hit) { dmp(seg4, seg2, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // Both end corner pairs {1, 2} are checked against each other,
                            // crosswise and like-for-like.
                            if (wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[2]) ||
                                wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[1]) ||
                                wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[1]) ||
                                wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[2]))
                            {
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                // The sides pair crosswise, as in the End/End normal form: wall1
                                // side 0 with wall2 side 2, then wall1 side 2 with wall2 side 0.
                                seg1 = dmm(wall1, 0, false);
                                seg4 = dmm(wall2, 2, true);
                                rst = Intersection2.IntersectionTwoLines(seg1, seg4);
                                if (rst.Hit) { dmp(seg1, seg4, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, true);
                                seg3 = dmm(wall2, 0, false);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg3);
                                if (rst.Hit) { dmp(seg3, seg2, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                    }
                    break;
            }
            // No pairing matched, or a location is neither Beginning nor End; no side list was
            // cleared.
            return false;
        }
        /// <summary>
        /// Handles ends that overlap. It succeeds when either corner at wall1's joined end passes
        /// OnLineSegment against wall2's edge at its joined end. That edge is built from
        /// TopViewEdges, not TopViewEdgesIntersected. The edits made on success match
        /// IntersectTouchingEnds exactly for every combination, so the two methods differ only in
        /// their test.
        /// </summary>
        private static bool IntersectOverlappingEnds(BaseWall wall1, IntersectionLocation location1, BaseWall wall2, IntersectionLocation location2)
        {
            WallSegment seg1 = null, seg2 = null, seg3 = null, seg4 = null;
            Intersection2.LineIntersectionResult rst;

            switch (location1)
            {
                case IntersectionLocation.Beginning:
                    switch (location2)
                    {
                        case IntersectionLocation.Beginning:
                            // For wall2's Beginning, the edge runs between its TopViewEdges
                            // corners 0 and 3. The third argument is false in every test here.
                            if (wall1.TopViewEdgesIntersected[0].OnLineSegment(wall2.TopViewEdges[0], wall2.TopViewEdges[3], false) ||
                                wall1.TopViewEdgesIntersected[3].OnLineSegment(wall2.TopViewEdges[0], wall2.TopViewEdges[3], false))
                            {
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                seg1 = dmm(wall1, 0, true);
                                seg4 = dmm(wall2, 2, false);
                                rst = Intersection2.IntersectionTwoLines(seg1, seg4);
                                if (rst.Hit) { dmp(seg4, seg1, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, false);
                                seg3 = dmm(wall2, 0, true);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg3);
                                if (rst.Hit) { dmp(seg2, seg3, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // For wall2's End, the edge runs between its TopViewEdges corners 1
                            // and 2.
                            if (wall1.TopViewEdgesIntersected[0].OnLineSegment(wall2.TopViewEdges[1], wall2.TopViewEdges[2], false) ||
                                wall1.TopViewEdgesIntersected[3].OnLineSegment(wall2.TopViewEdges[1], wall2.TopViewEdges[2], false))
                            {
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                seg1 = dmm(wall1, 0, true);
                                seg3 = dmm(wall2, 0, false);
                                rst = Intersection2.IntersectionTwoLines(seg1, seg3);
                                if (rst.Hit) { dmp(seg3, seg1, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, false);
                                seg4 = dmm(wall2, 2, true);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg4);
                                if (rst.Hit) { dmp(seg2, seg4, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (location2)
                    {
                        case IntersectionLocation.Beginning:
                            // wall1's end corners 1 and 2 are tested against wall2's beginning
                            // edge.
                            if (wall1.TopViewEdgesIntersected[1].OnLineSegment(wall2.TopViewEdges[0], wall2.TopViewEdges[3], false) ||
                                wall1.TopViewEdgesIntersected[2].OnLineSegment(wall2.TopViewEdges[0], wall2.TopViewEdges[3], false))
                            {
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                seg1 = dmm(wall1, 0, false);
                                seg3 = dmm(wall2, 0, true);
                                rst = Intersection2.IntersectionTwoLines(seg1, seg3);
                                if (rst.Hit) { dmp(seg1, seg3, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, true);
                                seg4 = dmm(wall2, 2, false);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg4);
                                if (rst.Hit) { dmp(seg4, seg2, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // wall1's end corners are tested against wall2's end edge between
                            // corners 1 and 2.
                            if (wall1.TopViewEdgesIntersected[1].OnLineSegment(wall2.TopViewEdges[1], wall2.TopViewEdges[2], false) ||
                                wall1.TopViewEdgesIntersected[2].OnLineSegment(wall2.TopViewEdges[1], wall2.TopViewEdges[2], false))
                            {
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                seg1 = dmm(wall1, 0, false);
                                seg4 = dmm(wall2, 2, true);
                                rst = Intersection2.IntersectionTwoLines(seg1, seg4);
                                if (rst.Hit) { dmp(seg1, seg4, rst.IntersectionPoint); }
                                seg2 = dmm(wall1, 2, true);
                                seg3 = dmm(wall2, 0, false);
                                rst = Intersection2.IntersectionTwoLines(seg2, seg3);
                                if (rst.Hit) { dmp(seg3, seg2, rst.IntersectionPoint); }
                                return true;
                            }
                            break;
                    }
                    break;
            }
            // Neither corner passed, or a location is unhandled; no side list was cleared.
            return false;
        }
        /// <summary>
        /// Handles ends whose corners coincide in pairs. Both corners at wall1's joined end must
        /// match a fixed pair of wall2's joined-end corners, within tolerance dlz. On success it
        /// clears both joined end sides, calls the two-argument dmp on each side pair with no
        /// intersection point, and returns true; otherwise it returns false.
        /// </summary>
        private static bool IntersectCoincidentEnds(BaseWall wall1, IntersectionLocation location1, BaseWall wall2, IntersectionLocation location2)
        {
            WallSegment seg1 = null, seg2 = null, seg3 = null, seg4 = null;

            switch (location1)
            {
                case IntersectionLocation.Beginning:
                    switch (location2)
                    {
                        case IntersectionLocation.Beginning:
                            // Both conditions are required. Example: wall1 corners 0 and 3 at
                            // (2,0) and (2,1), with wall2 corners 3 and 0 at (2,0) and (2,1),
                            // pass; if only one pair matched, the method returns false.
                            if (wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[3], dlz) &&
                                wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[0], dlz))
                            {
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                seg1 = dmm(wall1, 0, true);
                                seg4 = dmm(wall2, 2, false);
                                // The side pairs and dmp argument order match
                                // IntersectTouchingEnds for this combination, but no intersection
                                // is computed.
                                dmp(seg4, seg1);
                                seg2 = dmm(wall1, 2, false);
                                seg3 = dmm(wall2, 0, true);
                                dmp(seg2, seg3);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // wall1's corner 0 must match wall2's corner 1, and wall1's corner 3
                            // must match wall2's corner 2.
                            if (wall1.TopViewEdgesIntersected[0].NearEqual(wall2.TopViewEdgesIntersected[1], dlz) &&
                                wall1.TopViewEdgesIntersected[3].NearEqual(wall2.TopViewEdgesIntersected[2], dlz))
                            {
                                wall1.WallSides[3].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                seg1 = dmm(wall1, 0, true);
                                seg3 = dmm(wall2, 0, false);
                                dmp(seg3, seg1);
                                seg2 = dmm(wall1, 2, false);
                                seg4 = dmm(wall2, 2, true);
                                dmp(seg2, seg4);
                                return true;
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (location2)
                    {
                        case IntersectionLocation.Beginning:
                            // wall1's corner 1 must match wall2's corner 0, and wall1's corner 2
                            // must match wall2's corner 3.
                            if (wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[0], dlz) &&
                                wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[3], dlz))
                            {
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[3].Segments.Clear();
                                seg1 = dmm(wall1, 0, false);
                                seg3 = dmm(wall2, 0, true);
                                dmp(seg1, seg3);
                                seg2 = dmm(wall1, 2, true);
                                seg4 = dmm(wall2, 2, false);
                                dmp(seg4, seg2);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // wall1's corner 1 must match wall2's corner 2, and wall1's corner 2
                            // must match wall2's corner 1.
                            if (wall1.TopViewEdgesIntersected[1].NearEqual(wall2.TopViewEdgesIntersected[2], dlz) &&
                                wall1.TopViewEdgesIntersected[2].NearEqual(wall2.TopViewEdgesIntersected[1], dlz))
                            {
                                wall1.WallSides[1].Segments.Clear();
                                wall2.WallSides[1].Segments.Clear();
                                seg1 = dmm(wall1, 0, false);
                                seg4 = dmm(wall2, 2, true);
                                dmp(seg1, seg4);
                                seg2 = dmm(wall1, 2, true);
                                seg3 = dmm(wall2, 0, false);
                                dmp(seg3, seg2);
                                return true;
                            }
                            break;
                    }
                    break;          
            }
            // No pairing matched within dlz, or a location is unhandled; no side list was cleared.
            return false;
        }
    }
}
