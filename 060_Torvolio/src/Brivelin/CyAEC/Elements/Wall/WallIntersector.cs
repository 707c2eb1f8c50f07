/*
 * Joins two walls in plan view at the ends named by two IntersectionLocation values. Beginning
 * cases test a wall's TopViewEdgesIntersected corners 0 and 3, End cases test corners 1 and 2, and
 * segments 0–1 and 2–3 serve as the other two edges. HL handles walls whose directions match,
 * directly or inverted, under NearEqual with hq. It tries UL, PL, SL, VL, EL, QL and NL in a fixed
 * order until one returns true. Each of SL to NL tests corners with OnLineSegment, IsPointInside
 * or IntersectionTwoLines, and only on a match obtains segments through F and pairs them through
 * U. ZL covers the remaining direction case through ML or V.
 */
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Geo3D;
using System;

namespace Brivelin.CyAEC.Elements.Wall
{
    #region implementation
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Tests end-segment corners of each wall against the other wall's end segment. Each
        /// location pair has two alternatives. The first starts from L's first end corner (0 at a
        /// beginning, 1 at an end) and the second from L's other end corner. Each needs that L
        /// corner to pass OnLineSegment against U's end segment and a U corner to pass against L's
        /// end segment. The first alternative that passes makes two F calls per wall, hands the
        /// results to U as two crossed pairs and returns true. Otherwise nothing is called and
        /// false comes back.
        /// </summary>
        private static bool SL(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            // Only the locals a branch needs get assigned, each straight from F before it is
            // passed to U, so none of these null starting values is ever handed on.
            WallSegment LS1 = null;
            WallSegment LS2 = null;
            WallSegment LE1 = null;
            WallSegment LE2 = null;
            WallSegment RS1 = null;
            WallSegment RS2 = null;
            WallSegment RE1 = null;
            WallSegment RE2 = null;

            // An F value other than Beginning or End, such as Between, matches no case here and
            // reaches the return false at the bottom with no F or U call made.
            switch (F)
            {
                case IntersectionLocation.Beginning:
                    switch (P)
                    {
                        // Both walls at their beginnings, so every test in this section uses the
                        // 0–3 segments of both walls. L's corner 0 is checked against U's 0–3
                        // first, and this branch acts only if the reverse check of U's corner 0
                        // against L's 0–3 also passes.
                        case IntersectionLocation.Beginning:
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, hq))
                            {
                                // If this reverse test fails, the code does not break; control
                                // falls through to the alternative starting from L's corner 3.
                                if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                {
                                    // The pairing crosses over: U's index 3 result goes with L's
                                    // index 0 result, and L's index 3 result with U's index 0
                                    // result. The U segment is the first argument in the first U
                                    // call and the second argument in the second.
                                    LS1 = WallIntersector.F(L, 0, true);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(RE2, LS1);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RS1 = WallIntersector.F(U, 0, true);
                                    WallIntersector.U(LE2, RS1);
                                    return true;
                                }
                            }
                            // Second alternative: L's corner 3 and U's corner 3 take the places of
                            // the two corner 0s, tested against the same two 0–3 segments.
                            if (L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[3].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                {
                                    // Here F is asked for index 2 with false on each wall,
                                    // alongside index 3 with true; the first alternative used
                                    // indices 0 and 3 with true on both walls.
                                    LE1 = WallIntersector.F(L, 2, false);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(LE1, RE2);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RE1 = WallIntersector.F(U, 2, false);
                                    WallIntersector.U(RE1, LE2);
                                    return true;
                                }
                            }
                            // Reached when neither alternative passed; the outer break then leads
                            // to return false with both walls untouched.
                            break;
                        // L's beginning against U's end: U's end segment is 1–2 in every test of
                        // this section, while L's stays 0–3.
                        case IntersectionLocation.End:
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, hq))
                            {
                                // The reverse test pairs L's corner 0 with U's corner 2, not U's
                                // corner 1.
                                if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                {
                                    LS1 = WallIntersector.F(L, 0, true);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    WallIntersector.U(RS2, LS1);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RE1 = WallIntersector.F(U, 2, true);
                                    WallIntersector.U(LE2, RE1);
                                    return true;
                                }
                            }
                            // Alternative starting from L's corner 3; its partner in the reverse
                            // test is U's corner 1.
                            if (L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[1].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                {
                                    // The F calls for index 0 on U and index 2 on L use false. U
                                    // receives U's segment first in one call and L's segment first
                                    // in the other.
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RS1 = WallIntersector.F(U, 0, false);
                                    WallIntersector.U(RS1, LE2);
                                    LE1 = WallIntersector.F(L, 2, false);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    WallIntersector.U(LE1, RS2);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;
                // L's end: corners 1 and 2 of L and its 1–2 segment replace corners 0 and 3 and
                // the 0–3 segment in every test below.
                case IntersectionLocation.End:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // L's end against U's beginning. HL also calls SL with the walls
                            // swapped, so a pair given as F = Beginning, P = End is tested here
                            // too, on the second call, with U in the first position.
                            if (L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, hq))
                            {
                                // The reverse test uses U's corner 3 against L's 1–2, so L's
                                // corner 1 and U's corner 3 form the first corner pair.
                                if (U.TopViewEdgesIntersected[3].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, hq))
                                {
                                    // F is asked for index 0 with false and index 1 with true on
                                    // L. L's index 0 result pairs with U's index 3 result, and U's
                                    // index 2 result with L's index 1 result.
                                    LS1 = WallIntersector.F(L, 0, false);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(LS1, RE2);
                                    LS2 = WallIntersector.F(L, 1, true);
                                    RE1 = WallIntersector.F(U, 2, false);
                                    WallIntersector.U(RE1, LS2);
                                    return true;
                                }
                            }
                            // Second alternative: L's corner 2 against U's 0–3 and U's corner 0
                            // against L's 1–2.
                            if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[3], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, hq))
                                {
                                    // All four F calls in this branch use true. L's index 1 result
                                    // goes first to U, while L's index 2 result goes second.
                                    LS2 = WallIntersector.F(L, 1, true);
                                    RS1 = WallIntersector.F(U, 0, true);
                                    WallIntersector.U(LS2, RS1);
                                    LE1 = WallIntersector.F(L, 2, true);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(RE2, LE1);
                                    return true;
                                }
                            }
                            break;
                        case IntersectionLocation.End:
                            // Both walls at their ends: every test uses the 1–2 segments, pairing
                            // corner 1 with corner 1 in this alternative and corner 2 with corner
                            // 2 in the next.
                            if (L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[1].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, hq))
                                {
                                    // Both walls get index 0 with false and index 1 with true.
                                    // Each wall's index 0 result is paired with the other wall's
                                    // index 1 result.
                                    LS1 = WallIntersector.F(L, 0, false);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    WallIntersector.U(LS1, RS2);
                                    LS2 = WallIntersector.F(L, 1, true);
                                    RS1 = WallIntersector.F(U, 0, false);
                                    WallIntersector.U(RS1, LS2);
                                    return true;
                                }
                            }
                            // Second alternative: corner 2 of each wall against the other wall's
                            // 1–2 segment.
                            if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[1],
                                U.TopViewEdgesIntersected[2], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[1],
                                    L.TopViewEdgesIntersected[2], false, hq))
                                {
                                    // All four F calls use true. L's index 1 result meets U's
                                    // index 2 result, and U's index 1 result meets L's index 2
                                    // result.
                                    LS2 = WallIntersector.F(L, 1, true);
                                    RE1 = WallIntersector.F(U, 2, true);
                                    WallIntersector.U(LS2, RE1);
                                    LE1 = WallIntersector.F(L, 2, true);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    WallIntersector.U(RS2, LE1);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;
            }
            // Returned by every path that did not match, including F or P values other than
            // Beginning and End. On all of these paths no F or U call has been made.
            return false;
        }

        /// <summary>
        /// Handles walls of unequal thickness. It first checks whether U's end segment, paired with
        /// L's 0–1 and 2–3 segments in IntersectionTwoLines, yields NoIntersection twice while
        /// IsPointInside on U accepts both L end corners. Failing that, both L end corners must
        /// pass OnLineSegment against U's end segment. On a match it empties one side list on each
        /// wall and rebuilds U's list as a single new WallSegment. It then makes two U calls
        /// linking that segment and what L returns for it to two F results from L.
        /// </summary>
        private static bool VL(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            // this test excludes walls of equal thickness
            if (Brivelin.CyMath.Util.NearEqual(L.Thickness, U.Thickness))
                return false;
            //
            WallSegment LS = null;
            // Unlike SL, VL builds one segment itself; next receives what L returns for that new
            // segment.
            WallSegment LS2 = null;
            WallSegment LE1 = null;
            WallSegment RE1 = null;
            WallSegment next = null;
            // hit records that the containment test passed; while it stays false the OnLineSegment
            // fallback must pass instead.
            bool hit = false;
            //
            switch (F)
            {
                case IntersectionLocation.Beginning:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // Reset in every section, so each section decides hit only from its
                            // own tests.
                            hit = false;

                            // test4 pairs L's 0–1 with U's 0–3, and test5 below pairs L's 2–3 with
                            // U's 0–3.
                            var test4 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[0], L.TopViewEdgesIntersected[1],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            var test5 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[2], L.TopViewEdgesIntersected[3],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            // For example, if both results report NoIntersection and IsPointInside
                            // on U accepts L's corners 0 and 3, hit becomes true and the
                            // OnLineSegment checks below are skipped. If either result has any
                            // other type, hit stays false whatever the corners.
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

                            // Fallback: both of L's beginning corners must pass OnLineSegment
                            // against U's 0–3 segment. Failing either breaks out of the inner
                            // switch, and the method returns false before any list is cleared.
                            if (hit == false)
                            {
                                if (!L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[0],
                                    U.TopViewEdgesIntersected[3], false, hq))
                                    break;
                                if (!L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[0],
                                    U.TopViewEdgesIntersected[3], false, hq))
                                    break;
                            }
                            //
                            L.WallSides[3].Segments.Clear();
                            // L's side 3 list is emptied on the line above, before F is asked for
                            // index 0 with true and index 2 with false.
                            LS = WallIntersector.F(L, 0, true);
                            LS2 = WallIntersector.F(L, 2, false);
                            //
                            U.WallSides[3].Segments.Clear();
                            // U's side 3 list is emptied and then holds exactly one segment, RE1,
                            // running from U's corner 3 to corner 0.
                            RE1 = new WallSegment(U.WallSides[3],
                                U.TopViewEdgesIntersected[3], U.TopViewEdgesIntersected[0]);
                            U.WallSides[3].Segments.Add(RE1);
                            // L is called only after RE1 has been added to U.WallSides[3]; its
                            // result is then paired with L's index 2 segment.
                            next = WallIntersector.L(RE1, false);
                            // RE1 is the first argument with L's index 0 segment second; in the
                            // next call L's segment comes first. The sections with F = End reverse
                            // both pairings.
                            WallIntersector.U(RE1, LS);
                            WallIntersector.U(LS2, next);
                            return true;
                        case IntersectionLocation.End:
                            // Same steps against U's end: U's 1–2 segment replaces 0–3 in every
                            // test, and U's side 1 is rebuilt instead of side 3.
                            hit = false;

                            // Locals declared in one section of a switch are in scope across the
                            // whole switch block, so this section needs names different from test4
                            // and test5 above.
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
                                    U.TopViewEdgesIntersected[2], false, hq))
                                    break;
                                if (!L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[1],
                                    U.TopViewEdgesIntersected[2], false, hq))
                                    break;
                            }
                            //
                            L.WallSides[3].Segments.Clear();
                            LS = WallIntersector.F(L, 0, true);
                            LS2 = WallIntersector.F(L, 2, false);
                            //
                            U.WallSides[1].Segments.Clear();
                            // LE1 runs from U's corner 1 to corner 2 and becomes the only segment
                            // in U.WallSides[1].
                            LE1 = new WallSegment(U.WallSides[1],
                                U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);
                            U.WallSides[1].Segments.Add(LE1);
                            next = WallIntersector.L(LE1, false);
                            // The new segment goes first with L's index 0 segment, and L's index 2
                            // segment goes first with next, as in the Beginning/Beginning section.
                            WallIntersector.U(LE1, LS);
                            WallIntersector.U(LS2, next);
                            return true;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // L's end against U's beginning: L's corners 1 and 2 are tested, and
                            // L's side 1, not side 3, is cleared.
                            hit = false;

                            // These names repeat ones from the previous inner switch, but that
                            // switch is a separate sibling block, so the declarations do not
                            // collide.
                            var test0 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[0], L.TopViewEdgesIntersected[1],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            var test1 = Intersection2.IntersectionTwoLines(
                            L.TopViewEdgesIntersected[2], L.TopViewEdgesIntersected[3],
                            U.TopViewEdgesIntersected[0], U.TopViewEdgesIntersected[3]);

                            if (test0.Type == Intersection2.LineIntersectionType.NoIntersection && test1.Type == Intersection2.LineIntersectionType.NoIntersection)
                            {
                                // Containment is tested with L's end corners 1 and 2; the
                                // IntersectionTwoLines calls still use L's 0–1 and 2–3.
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
                                    U.TopViewEdgesIntersected[3], false, hq))
                                    break;
                                if (!L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[0],
                                    U.TopViewEdgesIntersected[3], false, hq))
                                    break;
                            }
                            //
                            L.WallSides[1].Segments.Clear();
                            // F now gets index 0 with false and index 2 with true, the reverse of
                            // the flags used when F is Beginning.
                            LS = WallIntersector.F(L, 0, false);
                            LS2 = WallIntersector.F(L, 2, true);
                            //
                            U.WallSides[3].Segments.Clear();
                            RE1 = new WallSegment(U.WallSides[3],
                                U.TopViewEdgesIntersected[3], U.TopViewEdgesIntersected[0]);
                            U.WallSides[3].Segments.Add(RE1);
                            next = WallIntersector.L(RE1, false);
                            // The pairing reverses too: L's index 0 segment goes first with next,
                            // and RE1 goes first with L's index 2 segment.
                            WallIntersector.U(LS, next);
                            WallIntersector.U(RE1, LS2);
                            return true;
                        case IntersectionLocation.End:
                            // Both ends: L's corners 1 and 2 against U's 1–2 segment, with side 1
                            // cleared on both walls.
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
                                    U.TopViewEdgesIntersected[2], false, hq))
                                    break;
                                if (!L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[1],
                                    U.TopViewEdgesIntersected[2], false, hq))
                                    break;
                            }
                            //
                            L.WallSides[1].Segments.Clear();
                            LS = WallIntersector.F(L, 0, false);
                            LS2 = WallIntersector.F(L, 2, true);
                            //
                            U.WallSides[1].Segments.Clear();
                            LE1 = new WallSegment(U.WallSides[1],
                                U.TopViewEdgesIntersected[1], U.TopViewEdgesIntersected[2]);
                            U.WallSides[1].Segments.Add(LE1);
                            // next comes from the rebuilt side 1 segment. The U calls then follow
                            // the same order as the End/Beginning section above.
                            next = WallIntersector.L(LE1, false);
                            WallIntersector.U(LS, next);
                            WallIntersector.U(LE1, LS2);
                            return true;
                    }
                    break;
            }
            // Reached through a break, which always comes before any list is cleared, or for
            // locations other than Beginning and End.
            return false;
        }

        /// <summary>
        /// Acts when exactly one of L's two end corners is accepted by IsPointInside on
        /// U.TopViewEdgesIntersected. For example, with F = Beginning, if corner 0 is accepted and
        /// corner 3 is not, the first branch runs. If both or neither are accepted, both branches
        /// fail and false is returned. Each branch ends in the same F arguments and U pairs as the
        /// SL alternative in the same position, with all four F calls made before either U call. No
        /// thickness test is made and no side list is cleared.
        /// </summary>
        private static bool EL(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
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
                            // The test runs against U's whole TopViewEdgesIntersected, not one
                            // segment, so it does not depend on P; P only selects the F calls
                            // below.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                            {
                                // Requiring corner 3 to be rejected stops this branch when both
                                // corners are accepted. For unequal thicknesses, HL has already
                                // offered that case to VL.
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                                {
                                    LS1 = WallIntersector.F(L, 0, true);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RS1 = WallIntersector.F(U, 0, true);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(RE2, LS1);
                                    WallIntersector.U(LE2, RS1);
                                    return true;
                                }
                            }
                            // Mirror branch: L's corner 3 accepted and corner 0 rejected.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                                {
                                    // Index 2 uses false and index 3 uses true on both walls; L's
                                    // index 2 result pairs with U's index 3 result, and U's index
                                    // 2 result with L's index 3 result.
                                    LE1 = WallIntersector.F(L, 2, false);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RE1 = WallIntersector.F(U, 2, false);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(LE1, RE2);
                                    WallIntersector.U(RE1, LE2);
                                    return true;
                                }
                            }

                            // Neither branch passed, meaning both corners were accepted or both
                            // rejected.
                            break;
                        case IntersectionLocation.End:
                            // The IsPointInside tests here are identical to those of the
                            // Beginning/Beginning section; only U's F indices change.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                                {
                                    LS1 = WallIntersector.F(L, 0, true);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    RE1 = WallIntersector.F(U, 2, true);
                                    WallIntersector.U(RS2, LS1);
                                    WallIntersector.U(LE2, RE1);
                                    return true;
                                }
                            }
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[3], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[0], false, false))
                                {
                                    LE1 = WallIntersector.F(L, 2, false);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    // The second branch uses U's indices 0 and 1, with 0 taking
                                    // false, rather than 1 and 2 as in the first branch.
                                    RS1 = WallIntersector.F(U, 0, false);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    WallIntersector.U(LE1, RS2);
                                    WallIntersector.U(RS1, LE2);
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
                            // L's end: corners 1 and 2 take the places of 0 and 3 in both
                            // branches.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                                {
                                    LS1 = WallIntersector.F(L, 0, false);
                                    LS2 = WallIntersector.F(L, 1, true);
                                    RE1 = WallIntersector.F(U, 2, false);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(LS1, RE2);
                                    WallIntersector.U(RE1, LS2);
                                    return true;
                                }
                            }
                            // Mirror branch: L's corner 2 accepted and corner 1 rejected.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                                {
                                    LS2 = WallIntersector.F(L, 1, true);
                                    LE1 = WallIntersector.F(L, 2, true);
                                    RS1 = WallIntersector.F(U, 0, true);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(LS2, RS1);
                                    WallIntersector.U(RE2, LE1);
                                    return true;
                                }
                            }

                            break;
                        case IntersectionLocation.End:
                            // Same corner tests as the End/Beginning section; only U's F calls
                            // differ.
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                                {
                                    LS1 = WallIntersector.F(L, 0, false);
                                    LS2 = WallIntersector.F(L, 1, true);
                                    RS1 = WallIntersector.F(U, 0, false);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    WallIntersector.U(LS1, RS2);
                                    WallIntersector.U(RS1, LS2);
                                    return true;
                                }
                            }
                            if (U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[2], false, false))
                            {
                                if (!U.TopViewEdgesIntersected.IsPointInside(L.TopViewEdgesIntersected[1], false, false))
                                {
                                    LS2 = WallIntersector.F(L, 1, true);
                                    LE1 = WallIntersector.F(L, 2, true);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    RE1 = WallIntersector.F(U, 2, true);
                                    WallIntersector.U(LS2, RE1);
                                    WallIntersector.U(RS2, LE1);
                                    return true;
                                }
                            }

                            break;
                    }
                    break;
            }

            // Reached when no branch passed or the locations are not Beginning or End; no F or U
            // call has been made.
            return false;
        }

        /// <summary>
        /// Handles walls of equal thickness, the exact complement of VL's thickness test. Each of
        /// L's two end corners must pass OnLineSegment against one of U's segments 0–1 and 2–3, and
        /// each of U's end corners against one of L's. Only when all four pass is one side list on
        /// each wall emptied. F is then asked for indices 0 and 2 on both walls, and two U calls
        /// pair the results crosswise.
        /// </summary>
        private static bool QL(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            // this test only concerns walls of equal thickness.
            if (Brivelin.CyMath.Util.NearEqual(L.Thickness, U.Thickness) == false)
                return false;
            //
            WallSegment LS1 = null;
            WallSegment RS1 = null;
            WallSegment LE1 = null;
            WallSegment RE1 = null;
            //
            switch (F)
            {
                case IntersectionLocation.Beginning:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // When both locations are equal, each corner is tested against the
                            // segment whose index pair does not contain it: here L's 0 against U's
                            // 2–3, L's 3 against U's 0–1, U's 0 against L's 2–3 and U's 3 against
                            // L's 0–1.
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[2],
                            U.TopViewEdgesIntersected[3], false, hq))
                            {
                                if (L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[1], false, hq))
                                {
                                    if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[2],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                    {
                                        if (U.TopViewEdgesIntersected[3].OnLineSegment(L.TopViewEdgesIntersected[0],
                                        L.TopViewEdgesIntersected[1], false, hq))
                                        {
                                            //
                                            L.WallSides[3].Segments.Clear();
                                            // Both side 3 lists are emptied only after all four
                                            // tests passed, so a failed match clears nothing.
                                            U.WallSides[3].Segments.Clear();
                                            //
                                            LS1 = WallIntersector.F(L, 0, true);
                                            // Both walls get index 0 with true and index 2 with
                                            // false.
                                            LE1 = WallIntersector.F(L, 2, false);
                                            RS1 = WallIntersector.F(U, 0, true);
                                            RE1 = WallIntersector.F(U, 2, false);
                                            //
                                            WallIntersector.U(RE1, LS1);
                                            // U's index 2 result pairs with L's index 0 result,
                                            // and L's index 2 result with U's index 0 result.
                                            WallIntersector.U(LE1, RS1);
                                            //
                                            return true;
                                        }
                                    }
                                }
                            }
                            break;
                        case IntersectionLocation.End:
                            // When the locations differ, each corner is tested against the segment
                            // containing its own index: L's 0 against U's 0–1, L's 3 against U's
                            // 2–3, U's 1 against L's 0–1 and U's 2 against L's 2–3.
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[0],
                            U.TopViewEdgesIntersected[1], false, hq))
                            {
                                if (L.TopViewEdgesIntersected[3].OnLineSegment(U.TopViewEdgesIntersected[2],
                                U.TopViewEdgesIntersected[3], false, hq))
                                {
                                    if (U.TopViewEdgesIntersected[1].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[1], false, hq))
                                    {
                                        if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[2],
                                        L.TopViewEdgesIntersected[3], false, hq))
                                        {
                                            //
                                            L.WallSides[3].Segments.Clear();
                                            // U at its end, so U's side 1 is emptied rather than
                                            // side 3.
                                            U.WallSides[1].Segments.Clear();
                                            //
                                            LS1 = WallIntersector.F(L, 0, true);
                                            LE1 = WallIntersector.F(L, 2, false);
                                            // U's flags flip to index 0 with false and index 2
                                            // with true, matching the flags VL uses for L at its
                                            // end.
                                            RS1 = WallIntersector.F(U, 0, false);
                                            RE1 = WallIntersector.F(U, 2, true);
                                            //
                                            WallIntersector.U(RS1, LS1);
                                            WallIntersector.U(LE1, RE1);
                                            //
                                            return true;
                                        }
                                    }
                                }
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // Same own-index rule as the Beginning/End section: L's 1 against U's
                            // 0–1 and L's 2 against U's 2–3.
                            if (L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[0],
                            U.TopViewEdgesIntersected[1], false, hq))
                            {
                                if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[2],
                                U.TopViewEdgesIntersected[3], false, hq))
                                {
                                    if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[0],
                                    L.TopViewEdgesIntersected[1], false, hq))
                                    {
                                        if (U.TopViewEdgesIntersected[3].OnLineSegment(L.TopViewEdgesIntersected[2],
                                        L.TopViewEdgesIntersected[3], false, hq))
                                        {
                                            //
                                            L.WallSides[1].Segments.Clear();
                                            // L's side 1 and U's side 3 are emptied, following
                                            // each wall's location.
                                            U.WallSides[3].Segments.Clear();
                                            //
                                            LS1 = WallIntersector.F(L, 0, false);
                                            LE1 = WallIntersector.F(L, 2, true);
                                            RS1 = WallIntersector.F(U, 0, true);
                                            RE1 = WallIntersector.F(U, 2, false);
                                            //
                                            WallIntersector.U(LS1, RS1);
                                            WallIntersector.U(RE1, LE1);
                                            //
                                            return true;
                                        }
                                    }
                                }
                            }
                            break;
                        case IntersectionLocation.End:
                            // Same no-own-index rule as Beginning/Beginning: L's 1 against U's 2–3
                            // and L's 2 against U's 0–1.
                            if (L.TopViewEdgesIntersected[1].OnLineSegment(U.TopViewEdgesIntersected[2],
                            U.TopViewEdgesIntersected[3], false, hq))
                            {
                                if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[1], false, hq))
                                {
                                    if (U.TopViewEdgesIntersected[1].OnLineSegment(L.TopViewEdgesIntersected[2],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                    {
                                        if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[0],
                                        L.TopViewEdgesIntersected[1], false, hq))
                                        {
                                            //
                                            L.WallSides[1].Segments.Clear();
                                            // Both walls at their ends, so both side 1 lists are
                                            // emptied, and both walls get index 0 with false and
                                            // index 2 with true.
                                            U.WallSides[1].Segments.Clear();
                                            //
                                            LS1 = WallIntersector.F(L, 0, false);
                                            LE1 = WallIntersector.F(L, 2, true);
                                            RS1 = WallIntersector.F(U, 0, false);
                                            RE1 = WallIntersector.F(U, 2, true);
                                            //
                                            WallIntersector.U(RS1, LE1);
                                            WallIntersector.U(LS1, RE1);
                                            //
                                            return true;
                                        }
                                    }
                                }
                            }
                            break;
                    }
                    break;
            }

            // Reached when any of the four tests failed or the locations are not Beginning or End.
            return false;
        }

        /// <summary>
        /// Tests one corner pair along the walls' 0–1 or 2–3 segments instead of their end
        /// segments. L's corner (0 when F is Beginning, 2 when End) must pass OnLineSegment against
        /// U's 0–1 segment when P is Beginning or 2–3 when P is End. U's corner (0 or 2 by the same
        /// rule on P) must pass against L's segment starting at that L corner. Each passing section
        /// makes the same F calls and U pairs as one SL alternative and returns true.
        /// </summary>
        private static bool NL(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            //
            WallSegment LS1 = null;
            WallSegment LS2 = null;
            WallSegment LE1 = null;
            WallSegment LE2 = null;
            WallSegment RS1 = null;
            WallSegment RS2 = null;
            WallSegment RE1 = null;
            WallSegment RE2 = null;

            switch (F)
            {
                case IntersectionLocation.Beginning:
                    switch (P)
                    {
                        case IntersectionLocation.Beginning:
                            // Each section has one alternative only, so a failure of either test
                            // breaks straight to return false.
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[1], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[0],
                                L.TopViewEdgesIntersected[1], false, hq))
                                {
                                    // Same F arguments and U pairs as SL's first
                                    // Beginning/Beginning alternative, reached here by a different
                                    // test.
                                    LS1 = WallIntersector.F(L, 0, true);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RS1 = WallIntersector.F(U, 0, true);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(LE2, RS1);
                                    WallIntersector.U(RE2, LS1);
                                    //
                                    return true;
                                }
                            }
                            break;
                        case IntersectionLocation.End:
                            if (L.TopViewEdgesIntersected[0].OnLineSegment(U.TopViewEdgesIntersected[2],
                            U.TopViewEdgesIntersected[3], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[0],
                                L.TopViewEdgesIntersected[1], false, hq))
                                {
                                    // Same F arguments and U pairs as SL's first Beginning/End
                                    // alternative.
                                    LS1 = WallIntersector.F(L, 0, true);
                                    LE2 = WallIntersector.F(L, 3, true);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    RE1 = WallIntersector.F(U, 2, true);
                                    WallIntersector.U(LE2, RE1);
                                    WallIntersector.U(RS2, LS1);
                                    //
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
                            if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[0],
                                U.TopViewEdgesIntersected[1], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[0].OnLineSegment(L.TopViewEdgesIntersected[2],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                {
                                    // Same F arguments and U pairs as SL's second End/Beginning
                                    // alternative.
                                    LS2 = WallIntersector.F(L, 1, true);
                                    LE1 = WallIntersector.F(L, 2, true);
                                    RS1 = WallIntersector.F(U, 0, true);
                                    RE2 = WallIntersector.F(U, 3, true);
                                    WallIntersector.U(LS2, RS1);
                                    WallIntersector.U(RE2, LE1);
                                    //
                                    return true;
                                }
                            }
                            break;
                        case IntersectionLocation.End:
                            if (L.TopViewEdgesIntersected[2].OnLineSegment(U.TopViewEdgesIntersected[2],
                                U.TopViewEdgesIntersected[3], false, hq))
                            {
                                if (U.TopViewEdgesIntersected[2].OnLineSegment(L.TopViewEdgesIntersected[2],
                                    L.TopViewEdgesIntersected[3], false, hq))
                                {
                                    // Same F arguments and U pairs as SL's second End/End
                                    // alternative.
                                    LS2 = WallIntersector.F(L, 1, true);
                                    LE1 = WallIntersector.F(L, 2, true);
                                    RS2 = WallIntersector.F(U, 1, true);
                                    RE1 = WallIntersector.F(U, 2, true);
                                    WallIntersector.U(LS2, RE1);
                                    WallIntersector.U(RS2, LE1);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;
            }

            // No section passed, or the locations are not Beginning or End.
            return false;

        }


        /// <summary>
        /// Runs only for walls whose Direction values are NearEqual under hq, either directly or
        /// after U.Direction.Inverted(); for any other pair it returns false without calling a
        /// checker. The checkers are then tried in a fixed order, stopping at the first true. Every
        /// checker except UL is also tried with the walls and their locations swapped, so a
        /// configuration that only one argument order matches is still found. Since SL, VL, EL, QL
        /// and NL change nothing when they return false, each failed check leaves the walls as the
        /// next check finds them.
        /// </summary>
        private static bool HL(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            // When L.Direction is NearEqual to U.Direction, the inner test is skipped. When
            // neither U.Direction nor its Inverted() value matches, the method leaves here.
            if (L.Direction.NearEqual(U.Direction, hq) != true)
            {
                if (L.Direction.NearEqual(U.Direction.Inverted(), hq) != true)
                    return false;
            }

            // UL is tried once, first, and only with L in the first position.
            if (UL(L, F, U, P))
                return true;

            // PL is tried in both orders before any of the end-segment checks.
            if (PL(L, F, U, P))
                return true;

            if (PL(U, P, L, F))
                return true;

            // SL precedes VL and EL, so a corner match on the end segments takes priority over the
            // containment tests.
            if (SL(L, F, U, P))
                return true;

            if (SL(U, P, L, F))
                return true;

            // 
            if (VL(L, F, U, P))
                return true;

            // VL and QL split on thickness: when NearEqual reports the thicknesses equal, VL
            // returns false at once and only QL can match; otherwise QL returns false and only VL
            // can.
            if (VL(U, P, L, F))
                return true;

            // 
            if (EL(L, F, U, P))
                return true;

            // EL runs after VL, so the case where both of L's end corners are inside U, which EL
            // rejects, has already been offered to VL.
            if (EL(U, P, L, F))
                return true;

            //

            if (QL(L, F, U, P))
                return true;

            // QL runs before NL and only for equal thicknesses.
            if (QL(U, P, L, F))
                return true;

            //

            if (NL(L, F, U, P))
                return true;

            // NL is the last check; if it fails in both orders, HL returns false, and none of SL,
            // VL, EL, QL or NL has changed the walls.
            if (NL(U, P, L, F))
                return true;

            //
            return false;
        }
        
        /// <summary>
        /// Counterpart of HL for walls whose directions are neither NearEqual under hq nor
        /// NearEqual to the inverted direction. When either location is Between, it returns
        /// whatever ML returns. Otherwise it calls V and returns true whatever the walls'
        /// positions, so once past its first test it cannot report false for two Beginning or End
        /// locations.
        /// </summary>
        private static bool ZL(BaseWall L, IntersectionLocation F, BaseWall U, IntersectionLocation P)
        {
            // This is the exact negation of HL's entry test, so for a given pair of walls at most
            // one of HL and ZL gets past its first check.
            if (L.Direction.NearEqual(U.Direction, hq) == true
                || L.Direction.NearEqual(U.Direction.Inverted(), hq) == true)
                return false;
            //
            if (F == IntersectionLocation.Between ||
                P == IntersectionLocation.Between)
                return ML(L, F, U, P);
            //
            V(L, F, U, P);
            // Nothing from V is checked here; ZL reports true once V has been called.
            return true;
        }
        
    }
    #endregion
}
