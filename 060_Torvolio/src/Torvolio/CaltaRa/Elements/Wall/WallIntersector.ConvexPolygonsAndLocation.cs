/*
 * Classifies how two walls meet in top view by testing their four-corner outlines with
 * point-in-polygon tests, near-equal corner tests and segment-pair tests from Intersection2.
 * GetIntersectionLocationW1W2 first checks center-line endpoints for DivideRoomWall pairs, then
 * runs polygon tests in a fixed order: None, Between, Beginning, and finally
 * DoTwoConvexPolygonsIntersect, which labels any remaining contact End. TwoWallsBetween gives a
 * yes/no answer on whether w2 touches one side of w1, using corners 0 and 3 or corners 1 and 2
 * depending on isAdjacent. All three read outlines by corner index 0 to 3, so every outline passed
 * in must have at least four corners.
 */
using System;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using static Torvolio.CyMath.Geo2D.Intersection2;

using Torvolio.CyGUI;
using Torvolio.CyCatalog;
using Torvolio.CyCore;

using Torvolio.CyPlugIn;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        #region Topview

        /// <summary>
        /// Returns true when any one of a fixed list of contact patterns between quads aR and aC
        /// matches, and false only when none does. Each test returns on its own, so the result is
        /// the logical OR of all of them. Edges are named by corner pairs: for example, aR's edge
        /// 1-2 runs from aR[1] to aR[2], and edge 3-0 closes each loop.
        /// </summary>
        static bool DoTwoConvexPolygonsIntersect(Poly2 aR, Poly2 aC)
        {

            Poly2List polys = new Poly2List();
            polys.Add(aR);
            polys.Add(aC);
            //The if statements represent the four possible cases in which two rectangles could collide
            if (aR[3].NearEqual(aC[2]) &&
               aR[2].NearEqual(aC[1]) &&
               aC.IsPointInside(aR[0], true, true) &&
               aC.IsPointInside(aR[1], true, true))
            {
                // Reached when aR's edge 2-3 lies on aC's edge 1-2 with corners matched in reverse
                // order, and aR's remaining corners 0 and 1 lie inside aC.
                return true;
            }
            // Same as the first case, but aR's edge 2-3 lies on aC's edge 3-0 instead: aR[3] sits
            // on aC[0] and aR[2] on aC[3].
            if (aR[3].NearEqual(aC[0]) &&
                aR[2].NearEqual(aC[3]) &&
                aC.IsPointInside(aR[0], true, true) &&
                aC.IsPointInside(aR[1], true, true))
            {
                return true;
            }
            // Here aR's edge 0-1 lies on aC's edge 1-2 and both far corners aR[2] and aR[3] are
            // outside aC. aR[3] is tested with the single-argument IsPointInside, while aR[2] uses
            // the two-flag form.
            if (aR[0].NearEqual(aC[2]) &&
                aR[1].NearEqual(aC[1]) &&
                !aC.IsPointInside(aR[2], true, true) && !aC.IsPointInside(aR[3]))
            {
                return true;
            }
            // Mirror of the previous case, with aR's edge 0-1 on aC's edge 3-0.
            if (aR[0].NearEqual(aC[0]) &&
                aR[1].NearEqual(aC[3]) &&
                !aC.IsPointInside(aR[2], true, true) && !aC.IsPointInside(aR[3]))
            {
                return true;
            }

            // Either corner of aR's edge 1-2 lying inside aC counts as contact by itself.
            if (aC.IsPointInside(aR[1], true, true) || aC.IsPointInside(aR[2], true, true))
            {
                return true;
            }

            // Compares aR's edge 1-2 with the two opposite aC edges, 0-1 and 2-3. If both pairs
            // are reported as OverLap, the method returns true.
            LineIntersectionResult resultA = Intersection2.IntersectionTwoLines(aC[0], aC[1], aR[1], aR[2]);
            LineIntersectionResult resultB = Intersection2.IntersectionTwoLines(aC[2], aC[3], aR[1], aR[2]);

            if (resultA.Type == LineIntersectionType.OverLap && resultB.Type == LineIntersectionType.OverLap)
            {
                return true;
            }
            // With OverLap against aC's edge 0-1 alone, an OverLap on either neighbouring edge,
            // 3-0 or 1-2, also counts.
            if (resultA.Type == LineIntersectionType.OverLap)
            {
                resultB = Intersection2.IntersectionTwoLines(aC[3], aC[0], aR[1], aR[2]);
                if (resultB.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }
                resultB = Intersection2.IntersectionTwoLines(aC[1], aC[2], aR[1], aR[2]);
                if (resultB.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }
            }
            // Recomputes the pair held in resultB above, because the previous block may have
            // overwritten resultB. The follow-up then starts from aC's edge 2-3.
            resultA = Intersection2.IntersectionTwoLines(aC[2], aC[3], aR[1], aR[2]);
            if (resultA.Type == LineIntersectionType.OverLap)
            {
                resultB = Intersection2.IntersectionTwoLines(aC[3], aC[0], aR[1], aR[2]);
                if (resultB.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }
                resultB = Intersection2.IntersectionTwoLines(aC[1], aC[2], aR[1], aR[2]);
                if (resultB.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }
            }
            // aR's edge 2-3 against aC's edge 2-3: a NoneParallel hit while aC[1] sits on aR's
            // edge 2-3 returns true.
            resultA = Intersection2.IntersectionTwoLines(aC[2], aC[3], aR[2], aR[3]);
            if (aC[1].OnLineSegment(aR[2], aR[3]) && resultA.Hit &&
                resultA.Type == LineIntersectionType.NoneParallel)
            {
                return true;
            }
            // When those edges overlap, the method returns true if aC's edge 0-1 properly
            // intersects aR's edge 2-3, or if that intersection point is NearEqual to aR[2] with
            // dlz.
            if (resultA.Type == LineIntersectionType.OverLap)
            {
                resultB = Intersection2.IntersectionTwoLines(aC[0], aC[1], aR[2], aR[3]);
                if (resultB.Type == LineIntersectionType.Intersect ||
                    aR[2].NearEqual(resultB.IntersectionPoint, dlz))
                {
                    return true;
                }
            }

            // Same pattern with aC's edges swapped: edge 0-1 is paired with corner aC[3], and edge
            // 2-3 becomes the follow-up.
            resultA = Intersection2.IntersectionTwoLines(aC[0], aC[1], aR[2], aR[3]);
            if (aC[3].OnLineSegment(aR[2], aR[3]) && resultA.Hit &&
                resultA.Type == LineIntersectionType.NoneParallel)
            {
                return true;
            }
            if (resultA.Type == LineIntersectionType.OverLap)
            {
                resultB = Intersection2.IntersectionTwoLines(aC[2], aC[3], aR[2], aR[3]);
                if (resultB.Type == LineIntersectionType.Intersect ||
                    aR[2].NearEqual(resultB.IntersectionPoint, dlz))
                {
                    return true;
                }
            }


            // The next two blocks repeat this pattern on aR's opposite edge 0-1, comparing the
            // follow-up intersection point with aR[1] instead of aR[2].
            resultA = Intersection2.IntersectionTwoLines(aC[0], aC[1], aR[0], aR[1]);
            if (aC[2].OnLineSegment(aR[0], aR[1]) && resultA.Hit &&
                resultA.Type == LineIntersectionType.NoneParallel)
            {
                return true;
            }
            if (resultA.Type == LineIntersectionType.OverLap)
            {
                resultB = Intersection2.IntersectionTwoLines(aC[2], aC[3], aR[0], aR[1]);
                if (resultB.Type == LineIntersectionType.Intersect ||
                    aR[1].NearEqual(resultB.IntersectionPoint, dlz))
                {
                    return true;
                }
            }

            resultA = Intersection2.IntersectionTwoLines(aC[2], aC[3], aR[0], aR[1]);
            if (aC[0].OnLineSegment(aR[0], aR[1]) && resultA.Hit &&
                resultA.Type == LineIntersectionType.NoneParallel)
            {
                return true;
            }
            if (resultA.Type == LineIntersectionType.OverLap)
            {
                resultB = Intersection2.IntersectionTwoLines(aC[0], aC[1], aR[0], aR[1]);
                if (resultB.Type == LineIntersectionType.Intersect ||
                    aR[1].NearEqual(resultB.IntersectionPoint, dlz))
                {
                    return true;
                }
            }
            // Walks all four aC edges; j wraps from 4 to 0, so the last step tests edge 3-0. A Hit
            // of type OverLap with aR's edge 1-2 on any of them returns true.
            for (int i = 0; i < 4; i++)
            {
                int j = i + 1;
                if (j >= 4)
                {
                    j = 0;
                }
                resultA = Intersection2.IntersectionTwoLines(aR[1], aR[2], aC[i], aC[j]);
                if (resultA.Hit && resultA.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }
            }
            // aR's edge 2-3 overlapping two adjacent aC edges, 0-1 and 1-2, counts only if it also
            // has a NoneParallel hit with the next edge, 2-3.
            resultA = Intersection2.IntersectionTwoLines(aR[2], aR[3], aC[0], aC[1]);
            resultB = Intersection2.IntersectionTwoLines(aR[2], aR[3], aC[1], aC[2]);
            if (resultA.Hit && resultB.Hit && resultA.Type == LineIntersectionType.OverLap &&
                resultB.Type == LineIntersectionType.OverLap)
            {
                LineIntersectionResult iresult = Intersection2.IntersectionTwoLines(aR[2], aR[3], aC[2], aC[3]);
                if (iresult.Hit && iresult.Type == LineIntersectionType.NoneParallel)
                {
                    return true;
                }
            }

            // Same test for adjacent aC edges 2-3 and 3-0, with the confirming NoneParallel hit on
            // edge 0-1.
            resultA = Intersection2.IntersectionTwoLines(aR[2], aR[3], aC[2], aC[3]);
            resultB = Intersection2.IntersectionTwoLines(aR[2], aR[3], aC[3], aC[0]);
            if (resultA.Hit && resultB.Hit && resultA.Type == LineIntersectionType.OverLap &&
                resultB.Type == LineIntersectionType.OverLap)
            {
                LineIntersectionResult iresult = Intersection2.IntersectionTwoLines(aR[2], aR[3], aC[0], aC[1]);
                if (iresult.Hit && iresult.Type == LineIntersectionType.NoneParallel)
                {
                    return true;
                }
            }


            // The last two blocks apply the same two-overlaps-plus-crossing test to aR's edge 0-1
            // instead of its edge 2-3.
            resultA = Intersection2.IntersectionTwoLines(aR[0], aR[1], aC[2], aC[3]);
            resultB = Intersection2.IntersectionTwoLines(aR[0], aR[1], aC[1], aC[2]);
            if (resultA.Hit && resultB.Hit && resultA.Type == LineIntersectionType.OverLap &&
                resultB.Type == LineIntersectionType.OverLap)
            {
                LineIntersectionResult iresult = Intersection2.IntersectionTwoLines(aR[0], aR[1], aC[0], aC[1]);
                if (iresult.Hit && iresult.Type == LineIntersectionType.NoneParallel)
                {
                    return true;
                }
            }

            resultA = Intersection2.IntersectionTwoLines(aR[0], aR[1], aC[0], aC[1]);
            resultB = Intersection2.IntersectionTwoLines(aR[0], aR[1], aC[3], aC[0]);
            if (resultA.Hit && resultB.Hit && resultA.Type == LineIntersectionType.OverLap &&
                resultB.Type == LineIntersectionType.OverLap)
            {
                LineIntersectionResult iresult = Intersection2.IntersectionTwoLines(aR[0], aR[1], aC[2], aC[3]);
                if (iresult.Hit && iresult.Type == LineIntersectionType.NoneParallel)
                {
                    return true;
                }
            }

            // No pattern matched; GetIntersectionLocationW1W2 then falls through to None.
            return false;
        }
        /// <summary>
        /// Returns where w2 meets w1 as an IntersectionLocation. The DivideRoomWall center-line
        /// tests come first and may return early. Otherwise the outlines, plain or intersected
        /// depending on intersectedEdges, go through an ordered chain where the first match wins,
        /// so a pair fitting both Between and Beginning is reported as Between. Example: outlines
        /// that RelationTwoPolygons reports as NonOverLap return None before any other test runs.
        /// </summary>
        public static IntersectionLocation GetIntersectionLocationW1W2(BaseWall w1, BaseWall w2,
            bool intersectedEdges)
        {
            // Both walls are DivideRoomWall. If w1's start point p1 lies on w2's center line or on
            // w2's intersected edges 0-1 or 2-3, the result is Beginning; if its end point p2
            // does, the result is End. If neither matches, control drops to the polygon tests.
            if ((w1 is DivideRoomWall) && (w2 is DivideRoomWall))
            {
                Line2 w1CenterLine = new Line2(w1.CenterLine);
                Line2 w2CenterLine = new Line2(w2.CenterLine);
                if (w1CenterLine.p1.OnLineSegment(w2CenterLine.p1, w2CenterLine.p2, true, dlz) ||
                    w1CenterLine.p1.OnLineSegment(w2.TopViewEdgesIntersected[0], w2.TopViewEdgesIntersected[1], true, dlz) ||
                    w1CenterLine.p1.OnLineSegment(w2.TopViewEdgesIntersected[2], w2.TopViewEdgesIntersected[3], true, dlz))
                {
                    return IntersectionLocation.Beginning;
                }
                if (w1CenterLine.p2.OnLineSegment(w2CenterLine.p1, w2CenterLine.p2, true, dlz) ||
                    w1CenterLine.p2.OnLineSegment(w2.TopViewEdgesIntersected[0], w2.TopViewEdgesIntersected[1], true, dlz) ||
                    w1CenterLine.p2.OnLineSegment(w2.TopViewEdgesIntersected[2], w2.TopViewEdgesIntersected[3], true, dlz))
                {
                    return IntersectionLocation.End;
                }
            }

            // Only w2 is DivideRoomWall. Either endpoint of w2's center line lying on w1's center
            // line, or on w1's intersected edges 0-1 or 2-3, gives Between. These calls pass false
            // where the branch above passes true. When only w1 is DivideRoomWall, both branches
            // are skipped.
            if (!(w1 is DivideRoomWall) && (w2 is DivideRoomWall))
            {
                Line2 w1CenterLine = new Line2(w1.CenterLine);
                Line2 w2CenterLine = new Line2(w2.CenterLine);
                if (w2CenterLine.p1.OnLineSegment(w1CenterLine.p1, w1CenterLine.p2, false, dlz) ||
                    w2CenterLine.p1.OnLineSegment(w1.TopViewEdgesIntersected[0], w1.TopViewEdgesIntersected[1], false, dlz) ||
                    w2CenterLine.p1.OnLineSegment(w1.TopViewEdgesIntersected[2], w1.TopViewEdgesIntersected[3], false, dlz))
                {
                    return IntersectionLocation.Between;
                }
                if (w2CenterLine.p2.OnLineSegment(w1CenterLine.p1, w1CenterLine.p2, false, dlz) ||
                    w2CenterLine.p2.OnLineSegment(w1.TopViewEdgesIntersected[0], w1.TopViewEdgesIntersected[1], false, dlz) ||
                    w2CenterLine.p2.OnLineSegment(w1.TopViewEdgesIntersected[2], w1.TopViewEdgesIntersected[3], false, dlz))
                {
                    return IntersectionLocation.Between;
                }
            }

            // Starts from the plain outlines. When intersectedEdges is set, CopyValuesFrom
            // overwrites their corner values with those of the intersected outlines.
            Poly2 p1 = new Poly2(w1.TopViewEdges);
            Poly2 p2 = new Poly2(w2.TopViewEdges);
            if (intersectedEdges)
            {
                p1.CopyValuesFrom(w1.TopViewEdgesIntersected);
                p2.CopyValuesFrom(w2.TopViewEdgesIntersected);
            }
            // The tests below run in this order and the first match wins, so reordering them
            // changes which label an overlapping pair receives.
            if (Intersection2.RelationTwoPolygons(p1, p2) == PolyRelationType.NonOverLap)
            {
                return IntersectionLocation.None;
            }
            else  if (IsPolygonIntersectionBetween(p1, p2))
            {
                return IntersectionLocation.Between;
            }
            else if (IsPolygonIntersectionAtBeginning(p1, p2))
            {
                return IntersectionLocation.Beginning;
            }
            else if(DoTwoConvexPolygonsIntersect(p1, p2))
            {
                // Any contact left after the Between and Beginning tests is labelled End.
                return IntersectionLocation.End;
            }
            // Reached when RelationTwoPolygons reports some relation other than NonOverLap but
            // none of the three contact tests matched.
            return IntersectionLocation.None;
        }
        /// <summary>
        /// Returns true when w2 touches the side of w1 chosen by isAdjacent: corners 0 and 3 (edge
        /// 3-0) when it is true, corners 1 and 2 (edge 1-2) otherwise. Both branches run the same
        /// sequence of tests and return on the first match; false means none matched. The tests mix
        /// w1's plain TopViewEdges and its TopViewEdgesIntersected, while w2 is mostly tested
        /// through its intersected outline.
        /// </summary>
        static bool TwoWallsBetween(BaseWall w1, BaseWall w2,
            bool isAdjacent, bool allowWallsToOvelap)
        {
            PolyRelationType res = Intersection2.RelationTwoPolygons(
                w1.TopViewEdgesIntersected, w2.TopViewEdgesIntersected);
            if (isAdjacent)
            {
                // A chosen w1 corner lying inside w2's intersected outline is enough.
                if (w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[0], true, true) ||
                   (w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[3], true, true)))
                {
                    return true;
                }
                LineIntersectionResult result;
                // A chosen w1 corner from either outline that is NearEqual, with dlz, to any of
                // w2's four intersected corners counts as touching.
                for (int i = 0; i < 4; i++)
                {
                    if (w1.TopViewEdges[0].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                    if (w1.TopViewEdges[3].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                    if (w1.TopViewEdgesIntersected[0].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                    if (w1.TopViewEdgesIntersected[3].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                }

                // With overlap allowed, the chosen corners are also tested against w2's plain
                // TopViewEdges outline.
                if (allowWallsToOvelap)
                {
                    if (w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[0], true, true) ||
                        w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[3], true, true))
                    {
                        return true;
                    }
                    if (w2.TopViewEdges.IsPointInside(w1.TopViewEdgesIntersected[0], true, true) ||
                        w2.TopViewEdges.IsPointInside(w1.TopViewEdgesIntersected[3], true, true))
                    {
                        return true;
                    }
                }
                // w2's intersected edges 0-1, 1-2 and 2-3 are each compared with w1's plain edge
                // 3-0. Overlap on edge 1-2 is enough by itself, while overlap on edge 0-1 or 2-3
                // also needs one of that edge's w2 corners inside w1's plain outline.
                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[0],
                    w2.TopViewEdgesIntersected[1], w1.TopViewEdges[3], w1.TopViewEdges[0]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    if (w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[0]) ||
                        w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[1]))
                    {
                        return true;
                    }
                }
                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[1],
                    w2.TopViewEdgesIntersected[2], w1.TopViewEdges[3], w1.TopViewEdges[0]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }

                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[2],
                    w2.TopViewEdgesIntersected[3], w1.TopViewEdges[3], w1.TopViewEdges[0]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    if (w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[2]) ||
                        w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[3]))
                    {
                        return true;
                    }
                }

                Poly2List polys = new Poly2List();
                polys.Add(w1.TopViewEdgesIntersected);
                polys.Add(w2.TopViewEdgesIntersected);
                // Overlap between w2's intersected edge 3-0 and w1's intersected edge 3-0 also
                // counts.
                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[3],
                    w2.TopViewEdgesIntersected[0], w1.TopViewEdgesIntersected[3], w1.TopViewEdgesIntersected[0]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }
                // Finally, any w2 corner, from either its intersected or plain outline, lying on
                // w1's intersected edge 3-0 counts as touching.
                foreach (Vector2 vec in w2.TopViewEdgesIntersected.Points)
                {
                    if (vec.OnLineSegment(w1.TopViewEdgesIntersected[3], w1.TopViewEdgesIntersected[0]))
                    {
                        return true;
                    }
                }
                foreach (Vector2 vec in w2.TopViewEdges.Points)
                {
                    if (vec.OnLineSegment(w1.TopViewEdgesIntersected[3], w1.TopViewEdgesIntersected[0]))
                    {
                        return true;
                    }
                }
            }
            else
            {
                // Mirror of the branch above, using w1's corners 1 and 2 and its edge 1-2. w2's
                // corners and edges are tested in the same order.
                if (w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[1], true, true) ||
                       (w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[2], true, true)))
                {
                    return true;
                }
                LineIntersectionResult result;
                // Compares w1's corners 1 and 2, from both outlines, with every w2 intersected
                // corner using dlz.
                for (int i = 0; i < 4; i++)
                {
                    if (w1.TopViewEdges[1].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                    if (w1.TopViewEdges[2].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                    if (w1.TopViewEdgesIntersected[1].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                    if (w1.TopViewEdgesIntersected[2].NearEqual(w2.TopViewEdgesIntersected[i], dlz))
                    {
                        return true;
                    }
                }

                if (allowWallsToOvelap)
                {
                    if (w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[1], true, true) ||
                        w2.TopViewEdgesIntersected.IsPointInside(w1.TopViewEdgesIntersected[2], true, true))
                    {
                        return true;
                    }
                    if (w2.TopViewEdges.IsPointInside(w1.TopViewEdgesIntersected[1], true, true) ||
                        w2.TopViewEdges.IsPointInside(w1.TopViewEdgesIntersected[2], true, true))
                    {
                        return true;
                    }
                }
                // The same three edge tests as above, now against w1's plain edge 1-2; only
                // overlap on w2's edge 1-2 needs no corner check.
                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[0],
                    w2.TopViewEdgesIntersected[1], w1.TopViewEdges[1], w1.TopViewEdges[2]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    if (w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[0]) ||
                        w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[1]))
                    {
                        return true;
                    }
                }
                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[1],
                    w2.TopViewEdgesIntersected[2], w1.TopViewEdges[1], w1.TopViewEdges[2]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }

                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[2],
                    w2.TopViewEdgesIntersected[3], w1.TopViewEdges[1], w1.TopViewEdges[2]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    if (w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[2]) ||
                        w1.TopViewEdges.IsPointInside(w2.TopViewEdgesIntersected[3]))
                    {
                        return true;
                    }
                }

                // Overlap of w2's intersected edge 3-0 with w1's intersected edge 1-2.
                result = Intersection2.IntersectionTwoLines(w2.TopViewEdgesIntersected[3],
                    w2.TopViewEdgesIntersected[0], w1.TopViewEdgesIntersected[1], w1.TopViewEdgesIntersected[2]);
                if (result.Hit && result.Type == LineIntersectionType.OverLap)
                {
                    return true;
                }
                // Any w2 corner, intersected or plain, on w1's intersected edge 1-2 counts as
                // touching.
                foreach (Vector2 vec in w2.TopViewEdgesIntersected.Points)
                {
                    if (vec.OnLineSegment(w1.TopViewEdgesIntersected[1], w1.TopViewEdgesIntersected[2]))
                    {
                        return true;
                    }
                }
                foreach (Vector2 vec in w2.TopViewEdges.Points)
                {
                    if (vec.OnLineSegment(w1.TopViewEdgesIntersected[1], w1.TopViewEdgesIntersected[2]))
                    {
                        return true;
                    }
                }
            }

            // No test matched on the chosen side of w1.
            return false;
        }
        #endregion

    }
}
