/*
 * Joins the meeting end of one wall to another wall by comparing corner points of their top-view
 * outlines and, when a pattern fits, pairing side segments of the two walls through dmm and dmp.
 * Each method takes both walls plus which end of each (Beginning or End) meets the other, switches
 * on that pair of locations, and returns true from the first branch that matches; before any false
 * return no Clear, dmm, dmp or dmi call has been made. The code treats TopViewEdgesIntersected as
 * four points, with side i running from point i to point (i+1) mod 4, so points 0 and 3 bound the
 * beginning face (side 3) and points 1 and 2 the end face (side 1). The methods differ in how they
 * detect the meeting: coincident corners, corners lying on each other's face, one corner inside
 * the other outline, or a face lying across the other face when the thicknesses differ. Where the
 * first three detect the same corner they pair the same sides in the same argument order.
 */
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using System;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Handles ends whose corners coincide under NearEqual with dlz. For each pair of locations
        /// it first tests corners that share the same role, then two cases where a corner of one
        /// wall meets the opposite corner of the other. In those cases a nested OnLineSegment test
        /// decides which face side is emptied: the face whose free corner lies on the other wall's
        /// face. If neither nested test holds, the later tests still run. Every dmp call here takes
        /// a third argument, p1 or p2 of one of the two segments being paired.
        /// </summary>
        private static bool TryJoinAtSharedCorner(BaseWall wall, IntersectionLocation location, BaseWall other,
         IntersectionLocation otherLocation)
        {
            // Every r local receives a segment of wall and every d local a segment of other. The
            // digit does not fix a side index: r3 holds side 3 in Beginning cases but side 2 in
            // some End cases. Each branch assigns only the four locals it pairs.
            WallSegment r1 = null;
            WallSegment r2 = null;
            WallSegment r3 = null;
            WallSegment r4 = null;
            WallSegment d1 = null;
            WallSegment d2 = null;
            WallSegment d3 = null;
            WallSegment d4 = null;
            // The outer switch fixes which face of wall is tested: points 0 and 3 at Beginning,
            // points 1 and 2 at End. A location other than Beginning or End skips every branch and
            // reaches the false return.
            switch (location)
            {
                case IntersectionLocation.Beginning:
                    // The inner switch picks the other wall's face. At its Beginning that is
                    // points 0 and 3 with face side 3; at its End it is points 1 and 2 with face
                    // side 1.
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // Point 0 of both walls coincides. The four sides meeting at that
                            // corner are paired crosswise: wall side 0 with the other's face side
                            // 3, and wall's face side 3 with the other's side 0. Neither face is
                            // emptied.
                            if (wall.TopViewEdgesIntersected[0].NearEqual(
                                other.TopViewEdgesIntersected[0], dlz))
                            {
                                r1 = dmm(wall, 0, true);
                                d4 = dmm(other, 3, true);
                                // Argument order and the point passed differ from branch to branch
                                // and are not tied to which wall a segment belongs to. Keep each
                                // call's order and point exactly when editing a branch.
                                dmp(d4, r1, d4.p2);
                                r3 = dmm(wall, 3, true);
                                d1 = dmm(other, 0, true);
                                dmp(r3, d1, r3.p2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[3].NearEqual(
                                      other.TopViewEdgesIntersected[3], dlz))
                            {
                                // Point 3 of both walls coincides. Wall side 2, which ends at
                                // point 3, is paired with the other's face side 3, and the other's
                                // side 2 is paired with wall's face side 3.
                                r2 = dmm(wall, 2, false);
                                d4 = dmm(other, 3, true);
                                dmp(r2, d4, r2.p2);
                                r3 = dmm(wall, 3, true);
                                d3 = dmm(other, 2, false);
                                dmp(d3, r3, d3.p2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[0].NearEqual(
                                other.TopViewEdgesIntersected[3], dlz))
                            {
                                // Wall point 0 meets other point 3, so the two beginning faces run
                                // along one line from a shared corner. Example: wall at
                                // (0,0),(10,0),(10,1),(0,1) and other at
                                // (0,2),(-10,2),(-10,0),(0,0). Wall point 3, at (0,1), lies on the
                                // other's face from (0,0) to (0,2), so this test holds.
                                if (wall.TopViewEdgesIntersected[3].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // With wall's face side emptied, its face takes no part in the
                                    // pairing. Wall side 0 is paired with the other's side 2; in
                                    // the example both lie on y = 0. Wall side 2 is paired with
                                    // the other's face side 3.
                                    wall.WallSides[3].Segments.Clear();
                                    r1 = dmm(wall, 0, true);
                                    d3 = dmm(other, 2, false);
                                    dmp(d3, r1, d3.p2);
                                    r2 = dmm(wall, 2, false);
                                    d4 = dmm(other, 3, true);
                                    dmp(r2, d4, r2.p2);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[0].OnLineSegment(
                                    wall.TopViewEdgesIntersected[0],
                                    wall.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // Here the other's point 0 lies on wall's face, so the other's
                                    // face side 3 is emptied instead. Wall side 0 is still paired
                                    // with the other's side 2. Wall's face side 3 is paired with
                                    // the other's side 0, passing d1.p1 rather than a point of the
                                    // wall segment.
                                    other.WallSides[3].Segments.Clear();
                                    r1 = dmm(wall, 0, true);
                                    d3 = dmm(other, 2, false);
                                    dmp(d3, r1, d3.p2);
                                    r3 = dmm(wall, 3, true);
                                    d1 = dmm(other, 0, true);
                                    dmp(r3, d1, d1.p1);
                                    return true;
                                }
                            }
                            // This is a separate if, not part of the chain above. It runs when
                            // nothing earlier returned, including the case where point 0 met point
                            // 3 but neither face lay on the other. It tests the mirrored meeting
                            // of wall point 3 with other point 0.
                            if (wall.TopViewEdgesIntersected[3].NearEqual(
                                other.TopViewEdgesIntersected[0], dlz))
                            {
                                // Wall point 0 lies on the other's face, so wall's face side 3 is
                                // emptied. Wall side 2 is paired with the other's side 0, and wall
                                // side 0 with the other's face side 3, passing r1.p1.
                                if (wall.TopViewEdgesIntersected[0].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    wall.WallSides[3].Segments.Clear();
                                    r2 = dmm(wall, 2, false);
                                    d1 = dmm(other, 0, true);
                                    dmp(r2, d1, r2.p2);
                                    r1 = dmm(wall, 0, true);
                                    d4 = dmm(other, 3, true);
                                    dmp(d4, r1, r1.p1);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[3].OnLineSegment(
                                    wall.TopViewEdgesIntersected[0],
                                    wall.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // The other's point 3 lies on wall's face, so the other's face
                                    // side 3 is emptied. Wall side 2 is paired with the other's
                                    // side 0, and wall's face side 3 with the other's side 2.
                                    other.WallSides[3].Segments.Clear();
                                    r2 = dmm(wall, 2, false);
                                    d1 = dmm(other, 0, true);
                                    dmp(r2, d1, r2.p2);
                                    r3 = dmm(wall, 3, true);
                                    d3 = dmm(other, 2, false);
                                    dmp(d3, r3, d3.p2);
                                    return true;
                                }
                            }
                            // No corner test matched for Beginning against Beginning, so the break
                            // leads to the false return.
                            break;
                        // Against the other wall's end face the corners cross over. Wall point 0
                        // is compared with the other's point 2, and wall point 3 with its point 1.
                        case IntersectionLocation.End:
                            if (wall.TopViewEdgesIntersected[0].NearEqual(
                                other.TopViewEdgesIntersected[2], dlz))
                            {
                                // Wall point 0 meets other point 2. Wall's face side 3 is paired
                                // with the other's side 2, which starts at that point. Wall side 0
                                // is paired with the other's face side 1, which ends there.
                                r3 = dmm(wall, 3, true);
                                d3 = dmm(other, 2, true);
                                dmp(r3, d3, r3.p2);
                                r1 = dmm(wall, 0, true);
                                d2 = dmm(other, 1, true);
                                dmp(d2, r1, d2.p2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[3].NearEqual(
                                      other.TopViewEdgesIntersected[1], dlz))
                            {
                                // Wall point 3 meets other point 1. Wall's face side 3 is paired
                                // with the other's side 0, and wall side 2 with the other's face
                                // side 1; both of the other's sides have point 1 as an end.
                                r3 = dmm(wall, 3, true);
                                d4 = dmm(other, 0, false);
                                dmp(d4, r3, d4.p2);
                                r2 = dmm(wall, 2, false);
                                d2 = dmm(other, 1, true);
                                dmp(r2, d2, r2.p2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[0].NearEqual(
                                other.TopViewEdgesIntersected[1], dlz))
                            {
                                // Wall point 0 meets other point 1 with the faces on one line. The
                                // nested tests check whose free corner lies on the other's face.
                                if (wall.TopViewEdgesIntersected[3].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // Wall point 3 is on the other's end face, so wall's face side
                                    // 3 is emptied. Wall side 0 is paired with the other's side 0,
                                    // and wall side 2 with the other's face side 1.
                                    wall.WallSides[3].Segments.Clear();
                                    r1 = dmm(wall, 0, true);
                                    d4 = dmm(other, 0, false);
                                    dmp(d4, r1, d4.p2);
                                    r2 = dmm(wall, 2, false);
                                    d2 = dmm(other, 1, true);
                                    dmp(r2, d2, r2.p2);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[2].OnLineSegment(
                                    wall.TopViewEdgesIntersected[0],
                                    wall.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // The other's point 2 is on wall's face, so the other's end
                                    // face side 1 is emptied. Wall side 0 is still paired with the
                                    // other's side 0, and wall's face side 3 with the other's side
                                    // 2, passing d3.p1.
                                    other.WallSides[1].Segments.Clear();
                                    r1 = dmm(wall, 0, true);
                                    d4 = dmm(other, 0, false);
                                    dmp(d4, r1, d4.p2);
                                    r3 = dmm(wall, 3, true);
                                    d3 = dmm(other, 2, true);
                                    dmp(r3, d3, d3.p1);
                                    return true;
                                }
                            }
                            // Reached when the chain above returned nothing, including an
                            // unresolved meeting of point 0 with point 1. It tests wall point 3
                            // against the other's point 2.
                            if (wall.TopViewEdgesIntersected[3].NearEqual(
                                other.TopViewEdgesIntersected[2], dlz))
                            {
                                if (wall.TopViewEdgesIntersected[0].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // Wall point 0 lies on the other's face, so wall's face side 3
                                    // is emptied. Wall side 2 is paired with the other's side 2,
                                    // and wall side 0 with the other's face side 1, passing r1.p1.
                                    wall.WallSides[3].Segments.Clear();
                                    r2 = dmm(wall, 2, false);
                                    d3 = dmm(other, 2, true);
                                    dmp(r2, d3, r2.p2);
                                    r1 = dmm(wall, 0, true);
                                    d2 = dmm(other, 1, true);
                                    dmp(d2, r1, r1.p1);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[1].OnLineSegment(
                                    wall.TopViewEdgesIntersected[0],
                                    wall.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // The other's point 1 lies on wall's face, so the other's side
                                    // 1 is emptied. Wall side 2 is paired with the other's side 2,
                                    // and wall's face side 3 with the other's side 0.
                                    other.WallSides[1].Segments.Clear();
                                    r2 = dmm(wall, 2, false);
                                    d3 = dmm(other, 2, true);
                                    dmp(r2, d3, r2.p2);
                                    r3 = dmm(wall, 3, true);
                                    d4 = dmm(other, 0, false);
                                    dmp(d4, r3, d4.p2);
                                    return true;
                                }
                            }
                            // Beginning against End found no match, so this falls through to the
                            // false return.
                            break;
                    }
                    break;
                // When wall meets at its End, its tested corners are points 1 and 2 and its face
                // side is side 1. Side 0 is requested with false and side 2 with true, the reverse
                // of the Beginning cases.
                case IntersectionLocation.End:
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // Wall point 1 meets other point 3. Wall side 0, which ends at point
                            // 1, is paired with the other's face side 3, and wall's face side 1
                            // with the other's side 2.
                            if (wall.TopViewEdgesIntersected[1].NearEqual(
                                other.TopViewEdgesIntersected[3], dlz))
                            {
                                r4 = dmm(wall, 0, false);
                                d4 = dmm(other, 3, true);
                                dmp(r4, d4, r4.p2);
                                r2 = dmm(wall, 1, true);
                                d3 = dmm(other, 2, false);
                                dmp(d3, r2, d3.p2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[2].NearEqual(
                                      other.TopViewEdgesIntersected[0], dlz))
                            {
                                // Wall point 2 meets other point 0. Wall's face side 1 is paired
                                // with the other's side 0, and the other's face side 3 with wall
                                // side 2. Here both dmp calls pass a p1 point, of d1 and of r3.
                                r2 = dmm(wall, 1, true);
                                d1 = dmm(other, 0, true);
                                dmp(r2, d1, d1.p1);
                                r3 = dmm(wall, 2, true);
                                d4 = dmm(other, 3, true);
                                dmp(d4, r3, r3.p1);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[1].NearEqual(
                                other.TopViewEdgesIntersected[0], dlz))
                            {
                                // Wall point 1 meets other point 0 with the two faces on one line.
                                // Which face is emptied depends on whose free corner lies on the
                                // other's face.
                                if (wall.TopViewEdgesIntersected[2].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // Wall point 2 lies on the other's face, so wall's end face
                                    // side 1 is emptied. Wall side 0 is paired with the other's
                                    // side 0, and wall side 2 with the other's face side 3,
                                    // passing r3.p1.
                                    wall.WallSides[1].Segments.Clear();
                                    r1 = dmm(wall, 0, false);
                                    d1 = dmm(other, 0, true);
                                    dmp(r1, d1, r1.p2);
                                    r3 = dmm(wall, 2, true);
                                    d4 = dmm(other, 3, true);
                                    dmp(d4, r3, r3.p1);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[3].OnLineSegment(
                                    wall.TopViewEdgesIntersected[1],
                                    wall.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // The other's point 3 lies on wall's face, so the other's face
                                    // side 3 is emptied. Wall side 0 is paired with the other's
                                    // side 0, and wall's face side 1 with the other's side 2.
                                    other.WallSides[3].Segments.Clear();
                                    r1 = dmm(wall, 0, false);
                                    d1 = dmm(other, 0, true);
                                    dmp(r1, d1, r1.p2);
                                    r2 = dmm(wall, 1, true);
                                    d3 = dmm(other, 2, false);
                                    dmp(d3, r2, d3.p2);
                                    return true;
                                }
                            }
                            // This independent test runs when nothing above returned. It checks
                            // wall point 2 meeting other point 3.
                            if (wall.TopViewEdgesIntersected[2].NearEqual(
                                other.TopViewEdgesIntersected[3], dlz))
                            {
                                if (wall.TopViewEdgesIntersected[1].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz))
                                {
                                    // Wall point 1 lies on the other's face, so wall's side 1 is
                                    // emptied. Wall side 0 is paired with the other's face side 3,
                                    // and wall side 2 with the other's side 2.
                                    wall.WallSides[1].Segments.Clear();
                                    r4 = dmm(wall, 0, false);
                                    d4 = dmm(other, 3, true);
                                    dmp(r4, d4, r4.p2);
                                    r3 = dmm(wall, 2, true);
                                    d3 = dmm(other, 2, false);
                                    dmp(d3, r3, d3.p2);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[0].OnLineSegment(
                                    wall.TopViewEdgesIntersected[1],
                                    wall.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // The other's point 0 lies on wall's face, so the other's side
                                    // 3 is emptied. Wall's face side 1 is paired with the other's
                                    // side 0, passing d1.p1, and wall side 2 with the other's side
                                    // 2.
                                    other.WallSides[3].Segments.Clear();
                                    r2 = dmm(wall, 1, true);
                                    d1 = dmm(other, 0, true);
                                    dmp(r2, d1, d1.p1);
                                    r3 = dmm(wall, 2, true);
                                    d3 = dmm(other, 2, false);
                                    dmp(d3, r3, d3.p2);
                                    return true;
                                }
                            }
                            // End against Beginning found no match.
                            break;
                        case IntersectionLocation.End:
                            // Both walls meet at their Ends, so same-index corners are compared
                            // first: point 1 with point 1, then point 2 with point 2.
                            if (wall.TopViewEdgesIntersected[1].NearEqual(
                                other.TopViewEdgesIntersected[1], dlz))
                            {
                                // Shared point 1. Wall side 0 is paired with the other's face side
                                // 1, and the other's side 0 with wall's face side 1. Neither face
                                // is emptied.
                                r4 = dmm(wall, 0, false);
                                d2 = dmm(other, 1, true);
                                dmp(r4, d2, r4.p2);
                                r2 = dmm(wall, 1, true);
                                d4 = dmm(other, 0, false);
                                dmp(d4, r2, d4.p2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[2].NearEqual(
                                    other.TopViewEdgesIntersected[2], dlz))
                            {
                                // Shared point 2. Wall's face side 1 is paired with the other's
                                // side 2, and the other's face side 1 with wall side 2.
                                r2 = dmm(wall, 1, true);
                                d3 = dmm(other, 2, true);
                                dmp(r2, d3, r2.p2);
                                r3 = dmm(wall, 2, true);
                                d2 = dmm(other, 1, true);
                                dmp(d2, r3, d2.p2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[1].NearEqual(
                                other.TopViewEdgesIntersected[2], dlz))
                            {
                                // Wall point 1 meets other point 2 along one face line, and the
                                // nested tests pick the face to empty.
                                if (wall.TopViewEdgesIntersected[2].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // Wall point 2 lies on the other's end face, so wall's side 1
                                    // is emptied. Wall side 0 is paired with the other's side 2,
                                    // and the other's face side 1 with wall side 2, passing r3.p1.
                                    wall.WallSides[1].Segments.Clear();
                                    r1 = dmm(wall, 0, false);
                                    d3 = dmm(other, 2, true);
                                    dmp(r1, d3, r1.p2);
                                    r3 = dmm(wall, 2, true);
                                    d2 = dmm(other, 1, true);
                                    dmp(d2, r3, r3.p1);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[1].OnLineSegment(
                                    wall.TopViewEdgesIntersected[1],
                                    wall.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // The other's point 1 lies on wall's face, so the other's side
                                    // 1 is emptied. Wall side 0 is paired with the other's side 2,
                                    // and the other's side 0 with wall's face side 1.
                                    other.WallSides[1].Segments.Clear();
                                    r1 = dmm(wall, 0, false);
                                    d3 = dmm(other, 2, true);
                                    dmp(r1, d3, r1.p2);
                                    r2 = dmm(wall, 1, true);
                                    d4 = dmm(other, 0, false);
                                    dmp(d4, r2, d4.p2);
                                    return true;
                                }
                            }
                            // This is the last test of the method: wall point 2 meeting other
                            // point 1.
                            if (wall.TopViewEdgesIntersected[2].NearEqual(
                                other.TopViewEdgesIntersected[1], dlz))
                            {
                                if (wall.TopViewEdgesIntersected[1].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // Wall point 1 lies on the other's face, so wall's side 1 is
                                    // emptied. Wall side 0 is paired with the other's face side 1,
                                    // and the other's side 0 with wall side 2.
                                    wall.WallSides[1].Segments.Clear();
                                    r4 = dmm(wall, 0, false);
                                    d2 = dmm(other, 1, true);
                                    dmp(r4, d2, r4.p2);
                                    r3 = dmm(wall, 2, true);
                                    d4 = dmm(other, 0, false);
                                    dmp(d4, r3, d4.p2);
                                    return true;
                                }
                                else if (other.TopViewEdgesIntersected[2].OnLineSegment(
                                    wall.TopViewEdgesIntersected[1],
                                    wall.TopViewEdgesIntersected[2], false, dlz))
                                {
                                    // The other's point 2 lies on wall's face, so the other's side
                                    // 1 is emptied. Wall's face side 1 is paired with the other's
                                    // side 2, passing d3.p1, and the other's side 0 with wall side
                                    // 2.
                                    other.WallSides[1].Segments.Clear();
                                    r2 = dmm(wall, 1, true);
                                    d3 = dmm(other, 2, true);
                                    dmp(r2, d3, d3.p1);
                                    r3 = dmm(wall, 2, true);
                                    d4 = dmm(other, 0, false);
                                    dmp(d4, r3, d4.p2);
                                    return true;
                                }
                            }
                            break;
                    }
                    break;
            }
            // Every break ends here. No branch matched, so this method has neither cleared nor
            // paired any side.
            return false;
        }

        /// <summary>
        /// Handles faces that overlap without a shared corner. A corner of wall must lie on the
        /// other's face segment, and the corresponding corner of other must lie on wall's face,
        /// checked in both directions. On a match it pairs the same sides, in the same argument
        /// order, as the same-index branches of TryJoinAtSharedCorner. Here dmp is called with two
        /// arguments only, and no face side is emptied.
        /// </summary>
        private static bool TryJoinAtCrossingEdges(BaseWall wall, IntersectionLocation location, BaseWall other,
            IntersectionLocation otherLocation)
        {
            WallSegment r1 = null;
            WallSegment r2 = null;
            WallSegment r3 = null;
            WallSegment r4 = null;
            WallSegment d1 = null;
            WallSegment d2 = null;
            WallSegment d3 = null;
            WallSegment d4 = null;
            switch (location)
            {
                case IntersectionLocation.Beginning:
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // Example: wall at (0,0),(10,0),(10,1),(0,1) and other at
                            // (0,0.5),(-10,0.5),(-10,-0.5),(0,-0.5). Wall point 0, at (0,0), lies
                            // on the other's face from (0,-0.5) to (0,0.5). The other's point 0,
                            // at (0,0.5), lies on wall's face. So this branch matches.
                            if (wall.TopViewEdgesIntersected[0].OnLineSegment(
                                other.TopViewEdgesIntersected[0],
                                other.TopViewEdgesIntersected[3], false, dlz)
                                && other.TopViewEdgesIntersected[0].OnLineSegment(
                                wall.TopViewEdgesIntersected[0],
                                wall.TopViewEdgesIntersected[3], false, dlz))
                            {
                                // Wall side 0 is paired with the other's face side 3, and wall's
                                // face side 3 with the other's side 0, even though the faces
                                // overlap.
                                r1 = dmm(wall, 0, true);
                                d4 = dmm(other, 3, true);
                                dmp(d4, r1);
                                r3 = dmm(wall, 3, true);
                                d1 = dmm(other, 0, true);
                                dmp(r3, d1);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[3].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz)
                                    && other.TopViewEdgesIntersected[3].OnLineSegment(
                                    wall.TopViewEdgesIntersected[0],
                                    wall.TopViewEdgesIntersected[3], false, dlz))
                            {
                                // Point 3 of each wall lies on the other's face. Wall side 2 is
                                // paired with the other's face side 3, and the other's side 2 with
                                // wall's face side 3.
                                r2 = dmm(wall, 2, false);
                                d4 = dmm(other, 3, true);
                                dmp(r2, d4);
                                r3 = dmm(wall, 3, true);
                                d3 = dmm(other, 2, false);
                                dmp(d3, r3);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // Against the other's end face, wall point 0 is tested with the
                            // other's point 2, and then wall point 3 with its point 1.
                            if (wall.TopViewEdgesIntersected[0].OnLineSegment(
                                other.TopViewEdgesIntersected[1],
                                other.TopViewEdgesIntersected[2], false, dlz)
                                && other.TopViewEdgesIntersected[2].OnLineSegment(
                                wall.TopViewEdgesIntersected[0],
                                wall.TopViewEdgesIntersected[3], false, dlz))
                            {
                                // Wall side 0 is paired with the other's face side 1, and wall's
                                // face side 3 with the other's side 2.
                                r1 = dmm(wall, 0, true);
                                d2 = dmm(other, 1, true);
                                dmp(d2, r1);
                                r3 = dmm(wall, 3, true);
                                d3 = dmm(other, 2, true);
                                dmp(r3, d3);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[3].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz)
                                    && other.TopViewEdgesIntersected[1].OnLineSegment(
                                    wall.TopViewEdgesIntersected[0],
                                    wall.TopViewEdgesIntersected[3], false, dlz))
                            {
                                // Wall's face side 3 is paired with the other's side 0, and wall
                                // side 2 with the other's face side 1.
                                r3 = dmm(wall, 3, true);
                                d4 = dmm(other, 0, false);
                                dmp(d4, r3);
                                r2 = dmm(wall, 2, false);
                                d2 = dmm(other, 1, true);
                                dmp(r2, d2);
                                return true;
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // Wall's end face meets the other's beginning face. Wall point 1 is
                            // checked against the other's point 3, and then wall point 2 against
                            // its point 0.
                            if (wall.TopViewEdgesIntersected[1].OnLineSegment(
                                other.TopViewEdgesIntersected[0],
                                other.TopViewEdgesIntersected[3], false, dlz)
                                && other.TopViewEdgesIntersected[3].OnLineSegment(
                                wall.TopViewEdgesIntersected[1],
                                wall.TopViewEdgesIntersected[2], false, dlz))
                            {
                                // Wall side 0 is paired with the other's face side 3, and the
                                // other's side 2 with wall's face side 1.
                                r1 = dmm(wall, 0, false);
                                d4 = dmm(other, 3, true);
                                dmp(r1, d4);
                                r2 = dmm(wall, 1, true);
                                d3 = dmm(other, 2, false);
                                dmp(d3, r2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[2].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz)
                                    && other.TopViewEdgesIntersected[0].OnLineSegment(
                                    wall.TopViewEdgesIntersected[1],
                                    wall.TopViewEdgesIntersected[2], false, dlz))
                            {
                                // Wall's face side 1 is paired with the other's side 0, and the
                                // other's face side 3 with wall side 2.
                                r2 = dmm(wall, 1, true);
                                d1 = dmm(other, 0, true);
                                dmp(r2, d1);
                                r4 = dmm(wall, 2, true);
                                d4 = dmm(other, 3, true);
                                dmp(d4, r4);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // When both walls are at their End, point 1 is checked against point 1
                            // first, and then point 2 against point 2.
                            if (wall.TopViewEdgesIntersected[1].OnLineSegment(
                                other.TopViewEdgesIntersected[1],
                                other.TopViewEdgesIntersected[2], false, dlz)
                                && other.TopViewEdgesIntersected[1].OnLineSegment(
                                wall.TopViewEdgesIntersected[1],
                                wall.TopViewEdgesIntersected[2], false, dlz))
                            {
                                // Wall side 0 is paired with the other's face side 1, and the
                                // other's side 0 with wall's face side 1.
                                r1 = dmm(wall, 0, false);
                                d2 = dmm(other, 1, true);
                                dmp(r1, d2);
                                r2 = dmm(wall, 1, true);
                                d1 = dmm(other, 0, false);
                                dmp(d1, r2);
                                return true;
                            }
                            else if (wall.TopViewEdgesIntersected[2].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz)
                                    && other.TopViewEdgesIntersected[2].OnLineSegment(
                                    wall.TopViewEdgesIntersected[1],
                                    wall.TopViewEdgesIntersected[2], false, dlz))
                            {
                                // Wall's face side 1 is paired with the other's side 2, and the
                                // other's face side 1 with wall side 2.
                                r2 = dmm(wall, 1, true);
                                d3 = dmm(other, 2, true);
                                dmp(r2, d3);
                                r3 = dmm(wall, 2, true);
                                d2 = dmm(other, 1, true);
                                dmp(d2, r3);
                                return true;
                            }
                            break;
                    }
                    break;
            }
            // Reached when neither crossing test held for the given locations.
            return false;
        }

        /// <summary>
        /// Handles a wall face lying across the other wall's face when the thicknesses differ. It
        /// matches when both face corners of wall lie on the other's face segment. It also matches
        /// when both of wall's long-side lines meet the other's face line at a point and both face
        /// corners are inside the other outline. On a match both face sides are emptied, and the
        /// other's face side is rebuilt as one segment over its whole face. dmi derives a second
        /// segment from it, and wall's two long sides are paired with those two.
        /// </summary>
        private static bool TryJoinAtEndFace(BaseWall wall, IntersectionLocation location, BaseWall other,
            IntersectionLocation otherLocation)
        {
            // Walls of nearly equal thickness return false here, before anything is read or
            // changed.
            if(Util.NearEqual(wall.Thickness,other.Thickness))
            {
                return false;
            }
            WallSegment r1 = null;
            WallSegment r2 = null;
            WallSegment d1 = null;
            WallSegment d2 = null;
            // flag starts false on every call, and only the one case that runs can set it. It
            // holds the intersection test so that the collinear test can be or-ed with it.
            var flag = false;       // 是否相交
            Intersection2.LineIntersectionResult ls1, ls2;
            switch (location)
            {
                case IntersectionLocation.Beginning:
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:
                            flag = false;
                            // ls1 follows wall's side 0 line, points 0 to 1, against the other's
                            // beginning face, points 0 to 3.
                            ls1 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0],
                                         wall.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[0],
                                         other.TopViewEdgesIntersected[3]);
                            // ls2 does the same for wall's side 2 line, points 2 to 3.
                            ls2 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2],
                                         wall.TopViewEdgesIntersected[3],
                                         other.TopViewEdgesIntersected[0],
                                         other.TopViewEdgesIntersected[3]);
                            // Both side lines must give a Point result, and both of wall's
                            // beginning corners must be inside the other's whole outline polygon
                            // by IsPointInside.
                            if (ls1.Type == Intersection2.LineIntersectionType.Point &&
                                ls2.Type == Intersection2.LineIntersectionType.Point &&
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[0],false, false) && 
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[3],false, false))
                            {
                                flag = true;
                            }
                            // Failing that, the join still applies when both beginning corners of
                            // wall lie on the other's face segment. For example, wall corners
                            // (0,0) and (0,1) lie on a face from (0,-1) to (0,2).
                            if (flag ||
                               (wall.TopViewEdgesIntersected[0].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz) && 
                                wall.TopViewEdgesIntersected[3].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz)))
                            {
                                // Wall's face side 3 is emptied before its long sides are fetched
                                // with the usual Beginning flags.
                                wall.WallSides[3].Segments.Clear();
                                r1 = dmm(wall, 0, true);
                                r2 = dmm(wall, 2, false);
                                other.WallSides[3].Segments.Clear();
                                // The new segment runs from the other's point 3 to point 0, the
                                // direction side 3 has under the point-order rule, and is added to
                                // the emptied side.
                                d2 = new WallSegment(other.WallSides[3],
                                 other.TopViewEdgesIntersected[3],
                                 other.TopViewEdgesIntersected[0]);
                                other.WallSides[3].Segments.Add(d2);
                                // dmi is called on the new face segment, and its result is paired
                                // with wall side 2. The face segment itself is paired with wall
                                // side 0.
                                var d3 = dmi(d2, false);
                                dmp(d2, r1);
                                dmp(r2, d3);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // These are the same two tests, but against the other's end face,
                            // points 1 to 2.
                            flag = false;
                            ls1 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0],
                                         wall.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[2]);
                            ls2 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2],
                                         wall.TopViewEdgesIntersected[3],
                                         other.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[2]);
                            if (ls1.Type == Intersection2.LineIntersectionType.Point &&
                                ls2.Type == Intersection2.LineIntersectionType.Point &&
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[0],false, false) && 
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[3],false, false))
                            {
                                flag = true;
                            }
                            if (flag ||
                               (wall.TopViewEdgesIntersected[0].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz) && 
                                wall.TopViewEdgesIntersected[3].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz)))
                            {
                                wall.WallSides[3].Segments.Clear();
                                r1 = dmm(wall, 0, true);
                                r2 = dmm(wall, 2, false);
                                // The other's end face side 1 is emptied and rebuilt as a single
                                // segment from point 1 to point 2.
                                other.WallSides[1].Segments.Clear();
                                d1 = new WallSegment(other.WallSides[1],
                                 other.TopViewEdgesIntersected[1],
                                 other.TopViewEdgesIntersected[2]);
                                other.WallSides[1].Segments.Add(d1);
                                // As in the Beginning case, the rebuilt face segment goes with
                                // wall side 0 and the dmi result with wall side 2.
                                var d3 = dmi(d1, false);
                                dmp(d1, r1);
                                dmp(r2, d3);
                                return true;
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (otherLocation)
                    {
                        case IntersectionLocation.Beginning:
                            // flag is not reset in the End cases, but it is still false because
                            // only one case runs per call. The side lines remain 0–1 and 2–3.
                            ls1 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0],
                                         wall.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[0],
                                         other.TopViewEdgesIntersected[3]);
                            ls2 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2],
                                         wall.TopViewEdgesIntersected[3],
                                         other.TopViewEdgesIntersected[0],
                                         other.TopViewEdgesIntersected[3]);
                            // At wall's End the corners that must be inside the other outline are
                            // points 1 and 2.
                            if (ls1.Type == Intersection2.LineIntersectionType.Point &&
                                ls2.Type == Intersection2.LineIntersectionType.Point &&
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[1],false, false) && 
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[2],false, false))
                            {
                                flag = true;
                            }
                            // As the fallback, both of wall's end corners, points 1 and 2, must
                            // lie on the other's beginning face.
                            if (flag ||
                               (wall.TopViewEdgesIntersected[1].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz) && 
                                wall.TopViewEdgesIntersected[2].OnLineSegment(
                                    other.TopViewEdgesIntersected[0],
                                    other.TopViewEdgesIntersected[3], false, dlz)))
                            {
                                // Wall's end face side 1 is emptied. Side 0 is then fetched with
                                // false and side 2 with true.
                                wall.WallSides[1].Segments.Clear();
                                r1 = dmm(wall, 0, false);
                                r2 = dmm(wall, 2, true);
                                other.WallSides[3].Segments.Clear();
                                d2 = new WallSegment(other.WallSides[3],
                                 other.TopViewEdgesIntersected[3],
                                 other.TopViewEdgesIntersected[0]);
                                other.WallSides[3].Segments.Add(d2);
                                var d3 = dmi(d2, false);
                                // The argument order is reversed from the Beginning cases: wall
                                // side 0 comes first with the dmi result, and the rebuilt face
                                // segment comes before wall side 2.
                                dmp(r1, d3);
                                dmp(d2, r2);
                                return true;
                            }
                            break;
                        case IntersectionLocation.End:
                            // Both walls are at their End, so wall's side lines are tested against
                            // the other's end face, points 1 to 2.
                            ls1 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0],
                                         wall.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[2]);
                            ls2 = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2],
                                         wall.TopViewEdgesIntersected[3],
                                         other.TopViewEdgesIntersected[1],
                                         other.TopViewEdgesIntersected[2]);
                            if (ls1.Type == Intersection2.LineIntersectionType.Point &&
                                ls2.Type == Intersection2.LineIntersectionType.Point &&
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[1], false, false) && 
                                other.TopViewEdgesIntersected.IsPointInside(
                                    wall.TopViewEdgesIntersected[2], false, false))
                            {
                                flag = true;
                            }
                            if (flag ||
                               (wall.TopViewEdgesIntersected[1].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz) && 
                                wall.TopViewEdgesIntersected[2].OnLineSegment(
                                    other.TopViewEdgesIntersected[1],
                                    other.TopViewEdgesIntersected[2], false, dlz)))
                            {
                                wall.WallSides[1].Segments.Clear();
                                r1 = dmm(wall, 0, false);
                                r2 = dmm(wall, 2, true);
                                // The other's end face side 1 is rebuilt from point 1 to point 2,
                                // as in the Beginning-against-End case.
                                other.WallSides[1].Segments.Clear();
                                d1 = new WallSegment(other.WallSides[1],
                                 other.TopViewEdgesIntersected[1],
                                 other.TopViewEdgesIntersected[2]);
                                other.WallSides[1].Segments.Add(d1);
                                var d3 = dmi(d1, false);
                                // The order matches the End-against-Beginning case: wall side 0
                                // with the dmi result first, then the rebuilt face with wall side
                                // 2.
                                dmp(r1, d3);
                                dmp(d1, r2);
                                return true;
                            }
                            break;
                    }
                    break;
            }
            // Reached when thicknesses differ but neither test held, or when the location is not
            // handled.
            return false;
        }

        /// <summary>
        /// Handles a meeting where exactly one of wall's two face corners lies inside the other
        /// outline, by IsPointInside. The inside corner selects the same crosswise pairs as the
        /// corner-sharing branches: the long side ending at that corner goes with the other's face
        /// side, and wall's face side with a long side of other. If both corners or neither are
        /// inside, nothing matches and the method returns false. All four segments are fetched
        /// before either dmp call.
        /// </summary>
        private static bool TryJoinAtInnerCorner(BaseWall wall, IntersectionLocation location, BaseWall other,
            IntersectionLocation otherLocation)
        {
            WallSegment r1 = null;
            WallSegment r2 = null;
            WallSegment r3 = null;
            WallSegment r4 = null;
            WallSegment d1 = null;
            WallSegment d2 = null;
            WallSegment d3 = null;
            WallSegment d4 = null;
            switch (location)
            {
                case IntersectionLocation.Beginning:
                    switch (otherLocation)
                    {
                        // Corner 0 of wall decides between side 0 and side 2, checked against the
                        // other's beginning outline.
                        case IntersectionLocation.Beginning:
                            // 若明的0号点在暗内部
                            if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0],false,false) && 
                               !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3], false, false))
                            {
                                // Example: wall at (0,0),(10,0),(10,1),(0,1) and other at
                                // (0.5,0.5),(-10,0.5),(-10,-1),(0.5,-1). Point (0,0) is inside the
                                // other outline and (0,1) is not, so wall side 0 is paired with
                                // the other's face side 3.
                                r1 = dmm(wall, 0, true);
                                r3 = dmm(wall, 3, true);
                                d1 = dmm(other, 0, true);
                                d4 = dmm(other, 3, true);
                                dmp(d4, r1);
                                dmp(r3, d1);
                                return true;
                            }
                            // 若明的3号点在暗内部
                            else if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3], false, false) && 
                                    !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0],false,false))
                            {
                                // Only point 3 is inside. Wall side 2 is paired with the other's
                                // face side 3, and the other's side 2 with wall's face side 3.
                                r2 = dmm(wall, 2, false);
                                r3 = dmm(wall, 3, true);
                                d3 = dmm(other, 2, false);
                                d4 = dmm(other, 3, true);
                                dmp(r2, d4);
                                dmp(d3, r3);
                                return true;
                            }
                            break;
                        // Against the other's end, the other's face side is side 1 and its long
                        // sides 0 and 2 are requested with the End flags.
                        case IntersectionLocation.End:
                            // 若明的0号点在暗内部
                            if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0],false,false) && 
                               !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3], false, false))
                            {
                                // Point 0 is inside. Wall side 0 is paired with the other's face
                                // side 1, and wall's face side 3 with the other's side 2.
                                r1 = dmm(wall, 0, true);
                                r3 = dmm(wall, 3, true);
                                d2 = dmm(other, 1, true);
                                d3 = dmm(other, 2, true);
                                dmp(d2, r1);
                                dmp(r3, d3);
                                return true;
                            }
                            // 若明的3号点在暗内部
                            else if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3], false, false) && 
                                    !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0],false,false))
                            {
                                // Point 3 is inside. Wall side 2 is paired with the other's face
                                // side 1, and the other's side 0 with wall's face side 3.
                                r2 = dmm(wall, 2, false);
                                r3 = dmm(wall, 3, true);
                                d1 = dmm(other, 0, false);
                                d2 = dmm(other, 1, true);
                                dmp(r2, d2);
                                dmp(d1, r3);
                                return true;
                            }
                            break;
                    }
                    break;
                case IntersectionLocation.End:
                    switch (otherLocation)
                    {
                        // At wall's End, corners 1 and 2 are tested, and wall's face side is side
                        // 1.
                        case IntersectionLocation.Beginning:
                            // 若明的1号点在暗内部
                            if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1],false,false) && 
                               !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2], false, false))
                            {
                                // Point 1 is inside. Wall side 0 is paired with the other's face
                                // side 3, and the other's side 2 with wall's face side 1.
                                r1 = dmm(wall, 0, false);
                                r2 = dmm(wall, 1, true);
                                d3 = dmm(other, 2, false);
                                d4 = dmm(other, 3, true);
                                dmp(r1, d4);
                                dmp(d3, r2);
                                return true;
                            }
                            // 若明的2号点在暗内部
                            else if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2],false, false) && 
                                    !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1],false, false))
                            {
                                // Point 2 is inside. Wall's face side 1 is paired with the other's
                                // side 0, and the other's face side 3 with wall side 2.
                                r2 = dmm(wall, 1, true);
                                r4 = dmm(wall, 2, true);
                                d1 = dmm(other, 0, true);
                                d4 = dmm(other, 3, true);
                                dmp(r2, d1);
                                dmp(d4, r4);
                                return true;
                            }
                            break;
                        // Both walls are at their End, so each face side is side 1.
                        case IntersectionLocation.End:
                            // 若明的1号点在暗内部
                            if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1],false,false) && 
                               !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2], false, false))
                            {
                                // Point 1 is inside. Wall side 0 is paired with the other's face
                                // side 1, and the other's side 0 with wall's face side 1.
                                r1 = dmm(wall, 0, false);
                                r2 = dmm(wall, 1, true);
                                d1 = dmm(other, 0, false);
                                d2 = dmm(other, 1, true);
                                dmp(r1, d2);
                                dmp(d1, r2);
                                return true;
                            }
                            // 若明的2号点在暗内部
                            else if (other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2],false, false) && 
                                    !other.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1],false, false))
                            {
                                // Point 2 is inside. Wall's face side 1 is paired with the other's
                                // side 2, and the other's face side 1 with wall side 2.
                                r2 = dmm(wall, 1, true);
                                r4 = dmm(wall, 2, true);
                                d2 = dmm(other, 1, true);
                                d3 = dmm(other, 2, true);
                                dmp(r2, d3);
                                dmp(d2, r4);
                                return true;
                            }
                            break;
                    }
                    break;
            }
            // Reached when both or neither of the tested corners are inside, or when the location
            // is not handled.
            return false;
        }
    }
}
