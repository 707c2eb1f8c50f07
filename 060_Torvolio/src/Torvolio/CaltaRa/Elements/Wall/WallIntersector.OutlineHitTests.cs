/*
 * Decides whether two four-vertex outlines (Poly2) count as a hit, using two private static
 * predicates that each run an ordered cascade of tests and return at the first rule that matches.
 * Both read vertices 0 to 3 by index and treat sides 0-1 and 2-3 as one pair of opposite sides.
 * They test them with IsPointInside, OnLineSegment, NearEqual and
 * Intersection2.IntersectionTwoLines, whose result types Intersection, Outer and Parallel drive
 * every branch. DLJBhittest compares two outlines with each other, while DLJFhittest tests one
 * outline against baseRoomPoly and is not symmetric in its arguments. They share no state beyond
 * dlz, which is passed to NearEqual, and neither calls the other.
 */
using System;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        #region Collapse(Private)
        /// <summary>
        /// Reads indexes 0 to 3 of both outlines, so each needs at least four vertices. Rules are
        /// tried in order and the first match wins, so moving a block changes results. The early
        /// false, when each outline has a vertex inside the other, outranks every true rule below
        /// it.
        /// </summary>
        private static bool DLJBhittest(Poly2 poly1, Poly2 poly2)
        {
            // 碰撞修整

            //build polylist
            Poly2List polylist = new Poly2List();
            polylist.Add(poly1);
            polylist.Add(poly2);

            bool poly1OnPoint = false;

            bool poly2OnPoint = false;

            // Stops at the first poly1 vertex found inside poly2 (flags true, true); only whether
            // any vertex is inside matters, not which one.
            for (int i = 0; i < 4; i++)
            {

                if (poly2.IsPointInside(poly1[i], true, true))
                {
                    poly1OnPoint = true;
                    break;
                }
            }

            // Same test the other way round: any vertex of poly2 inside poly1 under the same
            // flags.
            for (int i = 0; i < 4; i++)
            {

                if (poly1.IsPointInside(poly2[i], true, true))
                {
                    poly2OnPoint = true;
                    break;
                }
            }

            // When each outline holds a vertex of the other, the result is false no matter how
            // their sides cross.
            if (poly1OnPoint && poly2OnPoint)
            {
                return false;
            }

            // Go by the arguments, not the names: the poly1 results use poly1's side 0-1 and the
            // poly2 results use poly1's side 2-3, while Left means poly2's side 0-1 and Right
            // means poly2's side 2-3.
            var poly1Leftline = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[0], poly1[1]);
            var poly1Rightline = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[0], poly1[1]);

            var poly2Leftline = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[2], poly1[3]);
            var poly2Rightline = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[2], poly1[3]);

            // All four results are Intersection: each of poly1's two sides is crossed by both of
            // poly2's sides.
            if (poly1Leftline.Type == Intersection2.LineIntersectionType.Intersection
                && poly1Rightline.Type == Intersection2.LineIntersectionType.Intersection
                && poly2Leftline.Type == Intersection2.LineIntersectionType.Intersection
                && poly2Rightline.Type == Intersection2.LineIntersectionType.Intersection)
            {
                return true;
            }

            // poly1's side 0-1 is crossed by both poly2 sides while poly1's side 2-3 gets Outer
            // from both; the next block is the mirror case with poly1's sides swapped.
            if (poly1Leftline.Type == Intersection2.LineIntersectionType.Intersection
                && poly1Rightline.Type == Intersection2.LineIntersectionType.Intersection
                && poly2Leftline.Type == Intersection2.LineIntersectionType.Outer
                && poly2Rightline.Type == Intersection2.LineIntersectionType.Outer)
            {
                return true;
            }

            if (poly2Leftline.Type == Intersection2.LineIntersectionType.Intersection
                && poly2Rightline.Type == Intersection2.LineIntersectionType.Intersection
                && poly1Leftline.Type == Intersection2.LineIntersectionType.Outer
                && poly1Rightline.Type == Intersection2.LineIntersectionType.Outer)
            {
                return true;
            }

            // This and the next three blocks accept exactly one Intersection among the four
            // results with the other three Outer; any mix containing Parallel matches none of
            // these patterns.
            if (poly1Leftline.Type == Intersection2.LineIntersectionType.Intersection
                && poly1Rightline.Type == Intersection2.LineIntersectionType.Outer
                && poly2Leftline.Type == Intersection2.LineIntersectionType.Outer
                && poly2Rightline.Type == Intersection2.LineIntersectionType.Outer)
            {
                return true;
            }

            if (poly1Rightline.Type == Intersection2.LineIntersectionType.Intersection
                && poly1Leftline.Type == Intersection2.LineIntersectionType.Outer
                && poly2Leftline.Type == Intersection2.LineIntersectionType.Outer
                && poly2Rightline.Type == Intersection2.LineIntersectionType.Outer)
            {
                return true;
            }

            if (poly2Leftline.Type == Intersection2.LineIntersectionType.Intersection
                && poly1Leftline.Type == Intersection2.LineIntersectionType.Outer
                && poly1Rightline.Type == Intersection2.LineIntersectionType.Outer
                && poly2Rightline.Type == Intersection2.LineIntersectionType.Outer)
            {
                return true;
            }

            if (poly2Rightline.Type == Intersection2.LineIntersectionType.Intersection
                && poly1Leftline.Type == Intersection2.LineIntersectionType.Outer
                && poly1Rightline.Type == Intersection2.LineIntersectionType.Outer
                && poly2Leftline.Type == Intersection2.LineIntersectionType.Outer)
            {
                return true;
            }
            // Set when any of the four results is Intersection; it gates the two vertex-pair tests
            // that follow.
            bool boolCIHongBao = false;

            if (poly1Leftline.Type == Intersection2.LineIntersectionType.Intersection || poly1Rightline.Type == Intersection2.LineIntersectionType.Intersection)
            {
                boolCIHongBao = true;
            }

            if (poly2Leftline.Type == Intersection2.LineIntersectionType.Intersection || poly2Rightline.Type == Intersection2.LineIntersectionType.Intersection)
            {
                boolCIHongBao = true;
            }

            // poly2's vertices 0 and 3 both inside poly1 (flags true, true), plus at least one
            // crossing, gives true; the next block does the same for vertices 1 and 2. With
            // poly2[0] inside poly1, the early false guarantees that no poly1 vertex lies inside
            // poly2.
            if (poly1.IsPointInside(poly2[0], true, true) && poly1.IsPointInside(poly2[3], true, true) && boolCIHongBao)
            {
                return true;
            }

            if (poly1.IsPointInside(poly2[1], true, true) && poly1.IsPointInside(poly2[2], true, true) && boolCIHongBao)
            {
                return true;
            }

            // These four blocks accept poly2's side 3-0 or side 1-2 lying with both endpoints on
            // poly1's side 0-1 or side 2-3, tested by OnLineSegment with false.
            if (poly2[0].OnLineSegment(poly1[0], poly1[1], false) && poly2[3].OnLineSegment(poly1[0], poly1[1], false))
            {
                return true;
            }

            if (poly2[1].OnLineSegment(poly1[0], poly1[1], false) && poly2[2].OnLineSegment(poly1[0], poly1[1], false))
            {
                return true;
            }

            if (poly2[0].OnLineSegment(poly1[2], poly1[3], false) && poly2[3].OnLineSegment(poly1[2], poly1[3], false))
            {
                return true;
            }

            if (poly2[1].OnLineSegment(poly1[2], poly1[3], false) && poly2[2].OnLineSegment(poly1[2], poly1[3], false))
            {
                return true;
            }

            // Each of the next four blocks handles one end of poly2's side 0-3 or side 1-2 inside
            // poly1 (flags false, true) while the other end is not. For poly1's side 0-1, and then
            // its side 2-3, the two poly2 sides meeting at the inside vertex must give
            // Intersection, and the opposite side of the 0-1/2-3 pair must give Outer.
            if (poly1.IsPointInside(poly2[0], false, true) && !poly1.IsPointInside(poly2[3], false, true))
            {
                Intersection2.LineIntersectionResult lineHelper1 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper2 = Intersection2.IntersectionTwoLines(poly2[3], poly2[0], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper3 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[0], poly1[1]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    // The Outer point must not coincide with poly1[1] under NearEqual with dlz; if
                    // it does, control falls through to the next check instead of returning.
                    if (!poly1[1].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }

                // Same three crossings repeated against poly1's side 2-3, this time compared with
                // poly1[3].
                lineHelper1 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[2], poly1[3]);
                lineHelper2 = Intersection2.IntersectionTwoLines(poly2[3], poly2[0], poly1[2], poly1[3]);
                lineHelper3 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[2], poly1[3]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    if (!poly1[3].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }
            }

            // Vertex 1 inside and vertex 2 outside: sides 0-1 and 1-2 meet at vertex 1, side 2-3
            // supplies the Outer check, and poly1[0] then poly1[2] are the excluded end points.
            if (poly1.IsPointInside(poly2[1], false, true) && !poly1.IsPointInside(poly2[2], false, true))
            {
                Intersection2.LineIntersectionResult lineHelper1 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper2 = Intersection2.IntersectionTwoLines(poly2[1], poly2[2], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper3 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[0], poly1[1]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    if (!poly1[0].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }

                lineHelper1 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[2], poly1[3]);
                lineHelper2 = Intersection2.IntersectionTwoLines(poly2[1], poly2[2], poly1[2], poly1[3]);
                lineHelper3 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[2], poly1[3]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    if (!poly1[2].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }
            }

            // Vertex 2 inside and vertex 1 outside: sides 1-2 and 2-3 meet there, side 0-1
            // supplies the Outer check, and poly1[1] then poly1[3] are the excluded points.
            if (poly1.IsPointInside(poly2[2], false, true) && !poly1.IsPointInside(poly2[1], false, true))
            {
                Intersection2.LineIntersectionResult lineHelper1 = Intersection2.IntersectionTwoLines(poly2[1], poly2[2], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper2 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper3 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[0], poly1[1]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    if (!poly1[1].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }

                lineHelper1 = Intersection2.IntersectionTwoLines(poly2[1], poly2[2], poly1[2], poly1[3]);
                lineHelper2 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[2], poly1[3]);
                lineHelper3 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[2], poly1[3]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    if (!poly1[3].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }
            }

            // Vertex 3 inside and vertex 0 outside: sides 2-3 and 3-0 meet there, side 0-1
            // supplies the Outer check, and poly1[0] then poly1[2] are the excluded points.
            if (poly1.IsPointInside(poly2[3], false, true) && !poly1.IsPointInside(poly2[0], false, true))
            {
                Intersection2.LineIntersectionResult lineHelper1 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper2 = Intersection2.IntersectionTwoLines(poly2[3], poly2[0], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper3 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[0], poly1[1]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    if (!poly1[0].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }

                lineHelper1 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[2], poly1[3]);
                lineHelper2 = Intersection2.IntersectionTwoLines(poly2[3], poly2[0], poly1[2], poly1[3]);
                lineHelper3 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[2], poly1[3]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Outer)
                {
                    if (!poly1[2].NearEqual(lineHelper3.IntersectionPoint, dlz))
                    {
                        return true;
                    }
                }
            }

            // Reached only when no poly1 vertex lies inside poly2 under the first test; the four
            // results here use the same sides, in the same order, as the four computed earlier.
            if (!poly1OnPoint)
            {
                Intersection2.LineIntersectionResult lineHelper1 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper2 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[0], poly1[1]);
                Intersection2.LineIntersectionResult lineHelper3 = Intersection2.IntersectionTwoLines(poly2[0], poly2[1], poly1[2], poly1[3]);
                Intersection2.LineIntersectionResult lineHelper4 = Intersection2.IntersectionTwoLines(poly2[2], poly2[3], poly1[2], poly1[3]);
                if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper2.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper3.Type == Intersection2.LineIntersectionType.Intersection &&
                    lineHelper4.Type == Intersection2.LineIntersectionType.Intersection)
                {
                    return true;
                }

                // Unlike the exact patterns earlier, this only asks that one poly1 side be crossed
                // by both poly2 sides. For example, Intersection, Intersection, Parallel, Outer
                // matched none of those patterns, but if it is reached here it returns true.
                if ((lineHelper1.Type == Intersection2.LineIntersectionType.Intersection && lineHelper2.Type == Intersection2.LineIntersectionType.Intersection) ||
                    (lineHelper3.Type == Intersection2.LineIntersectionType.Intersection && lineHelper4.Type == Intersection2.LineIntersectionType.Intersection))
                {
                    return true;
                }
            }

            // No rule matched, so the pair is not a hit.
            return false;
        }

        /// <summary>
        /// Reads indexes 0 to 3 of poly and baseRoomPoly, so both need at least four vertices.
        /// Rules run in order and the first match returns. The coincident-vertex rules must stay
        /// ahead of the false return for an inside poly[1] or poly[2], because they require poly[2]
        /// to be inside.
        /// </summary>
        private static bool DLJFhittest(Poly2 poly, Poly2 baseRoomPoly)
        {
            // 碰撞修整
            if (baseRoomPoly.IsPointInside(poly[0], true, true) &&
                baseRoomPoly.IsPointInside(poly[1], true, true))
            {
                // With poly[0] and poly[1] inside (flags true, true), the result is true as soon
                // as poly[2] or poly[3] is not; all four inside falls through.
                if (!(baseRoomPoly.IsPointInside(poly[2], true, true)) ||
                    !(baseRoomPoly.IsPointInside(poly[3], true, true)))
                {
                    return true;
                }
            }

            // poly's side 0-1 matches baseRoomPoly's side 1-2 vertex for vertex (NearEqual without
            // dlz) with poly[2] and poly[3] inside; the next block does the same for
            // baseRoomPoly's side 3-0.
            if (poly[0].NearEqual(baseRoomPoly[1]) && poly[1].NearEqual(baseRoomPoly[2]) && baseRoomPoly.IsPointInside(poly[2], false, false) && baseRoomPoly.IsPointInside(poly[3], false, false))
            {
                return true;
            }

            if (poly[0].NearEqual(baseRoomPoly[3]) && poly[1].NearEqual(baseRoomPoly[0]) && baseRoomPoly.IsPointInside(poly[2], false, false) && baseRoomPoly.IsPointInside(poly[3], false, false))
            {
                return true;
            }

            // poly's side 2-3 sits on baseRoomPoly's vertices 2 and 1 here, or 0 and 3 in the next
            // block, with poly[0] and poly[1] both outside; poly[1] is tested with IsPointInside's
            // default arguments.
            if (poly[2].NearEqual(baseRoomPoly[2]) && poly[3].NearEqual(baseRoomPoly[1]) && !baseRoomPoly.IsPointInside(poly[0], false, false) && !baseRoomPoly.IsPointInside(poly[1]))
            {
                return true;
            }

            if (poly[2].NearEqual(baseRoomPoly[0]) && poly[3].NearEqual(baseRoomPoly[3]) && !baseRoomPoly.IsPointInside(poly[0], false, false) && !baseRoomPoly.IsPointInside(poly[1]))
            {
                return true;
            }

            // From here an inside poly[1] or poly[2] ends in false, and then an inside poly[0] or
            // poly[3] ends in true, so later rules only see outlines with no vertex inside under
            // these flags.
            if (baseRoomPoly.IsPointInside(poly[1], false, false) || baseRoomPoly.IsPointInside(poly[2], false, false))
            {
                return false;
            }

            if (baseRoomPoly.IsPointInside(poly[0], false, false) || baseRoomPoly.IsPointInside(poly[3], false, false))
            {
                return true;
            }

            // Both results test poly's side 0-3 against baseRoomPoly's sides 0-1 and 2-3; if it
            // crosses both, the result is true.
            Intersection2.LineIntersectionResult lineHelper1 = Intersection2.IntersectionTwoLines(baseRoomPoly[0], baseRoomPoly[1], poly[0], poly[3]);
            Intersection2.LineIntersectionResult lineHelper3 = Intersection2.IntersectionTwoLines(baseRoomPoly[2], baseRoomPoly[3], poly[0], poly[3]);

            if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection && lineHelper3.Type == Intersection2.LineIntersectionType.Intersection)
            {
                return true;
            }

            // If only side 0-1 is crossed, a crossing of side 3-0 or side 1-2 also returns true.
            if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection)
            {
                lineHelper3 = Intersection2.IntersectionTwoLines(baseRoomPoly[3], baseRoomPoly[0], poly[0], poly[3]);
                if (lineHelper3.Type == Intersection2.LineIntersectionType.Intersection)
                {
                    return true;
                }
                lineHelper3 = Intersection2.IntersectionTwoLines(baseRoomPoly[1], baseRoomPoly[2], poly[0], poly[3]);
                if (lineHelper3.Type == Intersection2.LineIntersectionType.Intersection)
                {
                    return true;
                }
            }

            // Recomputes the side 2-3 crossing with the same arguments as before and repeats the
            // side 3-0 and side 1-2 checks for it.
            lineHelper1 = Intersection2.IntersectionTwoLines(baseRoomPoly[2], baseRoomPoly[3], poly[0], poly[3]);

            if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection)
            {
                lineHelper3 = Intersection2.IntersectionTwoLines(baseRoomPoly[3], baseRoomPoly[0], poly[0], poly[3]);
                if (lineHelper3.Type == Intersection2.LineIntersectionType.Intersection)
                {
                    return true;
                }
                lineHelper3 = Intersection2.IntersectionTwoLines(baseRoomPoly[1], baseRoomPoly[2], poly[0], poly[3]);
                if (lineHelper3.Type == Intersection2.LineIntersectionType.Intersection)
                {
                    return true;
                }
            }

            // For poly's side 0-1: baseRoomPoly[1] lying on it while baseRoomPoly's side 2-3
            // reports Hit and Parallel gives true.
            lineHelper1 = Intersection2.IntersectionTwoLines(baseRoomPoly[2], baseRoomPoly[3], poly[0], poly[1]);
            Intersection2.LineIntersectionResult lineHelper2;
            if (baseRoomPoly[1].OnLineSegment(poly[0], poly[1]) && lineHelper1.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Parallel)
            {
                return true;
            }

            // If side 2-3 crosses poly's side 0-1, the result is true when side 0-1 is Outer
            // against it or its crossing point is within dlz of poly[0].
            if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection)
            {
                lineHelper2 = Intersection2.IntersectionTwoLines(baseRoomPoly[0], baseRoomPoly[1], poly[0], poly[1]);
                if (lineHelper2.Type == Intersection2.LineIntersectionType.Outer || poly[0].NearEqual(lineHelper2.IntersectionPoint, dlz))
                {
                    return true;
                }
            }

            // Mirror of the previous two checks, with baseRoomPoly's sides 0-1 and 2-3 swapped and
            // baseRoomPoly[3] as the on-segment vertex.
            lineHelper1 = Intersection2.IntersectionTwoLines(baseRoomPoly[0], baseRoomPoly[1], poly[0], poly[1]);

            if (baseRoomPoly[3].OnLineSegment(poly[0], poly[1]) && lineHelper1.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Parallel)
            {
                return true;
            }

            if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection)
            {
                lineHelper2 = Intersection2.IntersectionTwoLines(baseRoomPoly[2], baseRoomPoly[3], poly[0], poly[1]);
                if (lineHelper2.Type == Intersection2.LineIntersectionType.Outer || poly[0].NearEqual(lineHelper2.IntersectionPoint, dlz))
                {
                    return true;
                }
            }

            // Same pattern for poly's side 2-3: baseRoomPoly[2] on it with side 0-1 Parallel, or
            // side 0-1 crossing while side 2-3 is Outer or meets it near poly[3]. The block after
            // mirrors this with the two sides swapped and baseRoomPoly[0].
            lineHelper1 = Intersection2.IntersectionTwoLines(baseRoomPoly[0], baseRoomPoly[1], poly[2], poly[3]);

            if (baseRoomPoly[2].OnLineSegment(poly[2], poly[3]) && lineHelper1.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Parallel)
            {
                return true;
            }

            if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection)
            {
                lineHelper2 = Intersection2.IntersectionTwoLines(baseRoomPoly[2], baseRoomPoly[3], poly[2], poly[3]);
                if (lineHelper2.Type == Intersection2.LineIntersectionType.Outer || poly[3].NearEqual(lineHelper2.IntersectionPoint, dlz))
                {
                    return true;
                }
            }

            lineHelper1 = Intersection2.IntersectionTwoLines(baseRoomPoly[2], baseRoomPoly[3], poly[2], poly[3]);
            if (baseRoomPoly[0].OnLineSegment(poly[2], poly[3]) && lineHelper1.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Parallel)
            {
                return true;
            }

            if (lineHelper1.Type == Intersection2.LineIntersectionType.Intersection)
            {
                lineHelper2 = Intersection2.IntersectionTwoLines(baseRoomPoly[0], baseRoomPoly[1], poly[2], poly[3]);
                if (lineHelper2.Type == Intersection2.LineIntersectionType.Outer || poly[3].NearEqual(lineHelper2.IntersectionPoint, dlz))
                {
                    return true;
                }
            }

            // Walks all four sides of baseRoomPoly and wraps the last one back to vertex 0, so i =
            // 3 gives j = 0, the side 3-0; any Hit with Intersection against poly's side 0-3
            // returns true.
            for (int i = 0; i < 4; i++)
            {

                int j = i + 1;
                if (j >= 4)
                {
                    j = 0;
                }
                lineHelper1 = Intersection2.IntersectionTwoLines(poly[0], poly[3], baseRoomPoly[i], baseRoomPoly[j]);
                if (lineHelper1.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Intersection)
                {
                    return true;
                }
            }

            // poly's side 0-1 crossing baseRoomPoly's sides 0-1 and 1-2 (both Hit and
            // Intersection) gives true only when side 2-3 is Hit and Parallel; the next block
            // checks sides 2-3 and 3-0 with side 0-1 Parallel.
            lineHelper1 = Intersection2.IntersectionTwoLines(poly[0], poly[1], baseRoomPoly[0], baseRoomPoly[1]);
            lineHelper2 = Intersection2.IntersectionTwoLines(poly[0], poly[1], baseRoomPoly[1], baseRoomPoly[2]);
            if (lineHelper1.Hit && lineHelper2.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Intersection
                && lineHelper2.Type == Intersection2.LineIntersectionType.Intersection)
            {
                Intersection2.LineIntersectionResult lineHelper4 = Intersection2.IntersectionTwoLines(poly[0], poly[1], baseRoomPoly[2], baseRoomPoly[3]);
                if (lineHelper4.Hit && lineHelper4.Type == Intersection2.LineIntersectionType.Parallel)
                {
                    return true;
                }
            }

            lineHelper1 = Intersection2.IntersectionTwoLines(poly[0], poly[1], baseRoomPoly[2], baseRoomPoly[3]);
            lineHelper2 = Intersection2.IntersectionTwoLines(poly[0], poly[1], baseRoomPoly[3], baseRoomPoly[0]);
            if (lineHelper1.Hit && lineHelper2.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Intersection
                && lineHelper2.Type == Intersection2.LineIntersectionType.Intersection)
            {
                Intersection2.LineIntersectionResult lineHelper4 = Intersection2.IntersectionTwoLines(poly[0], poly[1], baseRoomPoly[0], baseRoomPoly[1]);
                if (lineHelper4.Hit && lineHelper4.Type == Intersection2.LineIntersectionType.Parallel)
                {
                    return true;
                }
            }

            // Same two checks for poly's side 2-3: first sides 2-3 and 1-2 crossing with side 0-1
            // Parallel, then sides 0-1 and 3-0 crossing with side 2-3 Parallel.
            lineHelper1 = Intersection2.IntersectionTwoLines(poly[2], poly[3], baseRoomPoly[2], baseRoomPoly[3]);
            lineHelper2 = Intersection2.IntersectionTwoLines(poly[2], poly[3], baseRoomPoly[1], baseRoomPoly[2]);
            if (lineHelper1.Hit && lineHelper2.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Intersection
                && lineHelper2.Type == Intersection2.LineIntersectionType.Intersection)
            {
                Intersection2.LineIntersectionResult lineHelper4 = Intersection2.IntersectionTwoLines(poly[2], poly[3], baseRoomPoly[0], baseRoomPoly[1]);
                if (lineHelper4.Hit && lineHelper4.Type == Intersection2.LineIntersectionType.Parallel)
                {
                    return true;
                }
            }

            lineHelper1 = Intersection2.IntersectionTwoLines(poly[2], poly[3], baseRoomPoly[0], baseRoomPoly[1]);
            lineHelper2 = Intersection2.IntersectionTwoLines(poly[2], poly[3], baseRoomPoly[3], baseRoomPoly[0]);
            if (lineHelper1.Hit && lineHelper2.Hit && lineHelper1.Type == Intersection2.LineIntersectionType.Intersection
                && lineHelper2.Type == Intersection2.LineIntersectionType.Intersection)
            {
                Intersection2.LineIntersectionResult lineHelper4 = Intersection2.IntersectionTwoLines(poly[2], poly[3], baseRoomPoly[2], baseRoomPoly[3]);
                if (lineHelper4.Hit && lineHelper4.Type == Intersection2.LineIntersectionType.Parallel)
                {
                    return true;
                }
            }

            // No rule matched, so poly does not count as a hit against baseRoomPoly.
            return false;
        }
        #endregion

    }
}
