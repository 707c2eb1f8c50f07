/*
 * Joins the outlines of two walls that meet at their caps, so their long sides run on as one loop
 * and the cap between them is removed or cut down. Each wall has four corner points (TopViewEdges)
 * and four sides (WallSides), and each side is a list of WallSegment objects linked by Join. The
 * code treats sides 0 and 2 as the long sides, side 3 as the cap at the beginning and side 1 as
 * the cap at the end. Side 0 is read from first to last segment going from beginning to end, and
 * side 2 the other way. IntersectExcess asks RelativeLocationOfInterSection at which end each wall
 * meets the other, then compares corners to choose a case: an exact end-to-end meeting of walls of
 * equal thickness, one flush long side on walls of unequal thickness, or one cap lying within the
 * other. Every case that changes a segment returns true right after it, so false means this
 * method's own code left both walls untouched.
 */
using System.Linq;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Returns true once it has merged the outlines of b and c where they meet, and false when
        /// none of its cases applies. Segments of both walls are changed in place. Every side the
        /// chosen case reads through Segments[0] or Segments[Count - 1] must hold at least one
        /// segment, because an empty list throws ArgumentOutOfRangeException.
        /// </summary>
        private static bool IntersectExcess(BaseWall b, BaseWall c)
        {
            // Gives where c meets b from b's point of view: at b's beginning (corners 0 and 3, cap
            // side 3) or at its end (corners 1 and 2, cap side 1). Every switch below handles only
            // Beginning and End, so any other value falls through to a return of false.
            IntersectionLocation intersectionLocation = RelativeLocationOfInterSection(b, c);
            // Asks the same question from c's side. The two answers together decide which of c's
            // corners and sides are compared with b's.
            IntersectionLocation intersectionLocation2 = RelativeLocationOfInterSection(c, b);

            // Special cases for fast calculations
            if (Torvolio.CyMath.Util.NearEqual(b.Thickness, c.Thickness))
            {
                // When the thicknesses are equal, only exact end-to-end meetings are handled. If
                // no corner test in this block matches, it returns false without reaching the
                // direction check or the overlap cases further down.
                switch (intersectionLocation)
                {
                    // b and c's end points are intersecting
                    case IntersectionLocation.Beginning:
                        // b meets c with its beginning. The inner switch picks c's corners by
                        // which end of c is involved.
                        switch (intersectionLocation2)
                        {
                            // b and c's end points are intersecting
                            case IntersectionLocation.Beginning:
                                // they are parallel
                                if (b.TopViewEdges[0].NearEqual(c.TopViewEdges[3]) && b.TopViewEdges[3].NearEqual(c.TopViewEdges[0]))
                                {
                                    // Both walls begin at the shared point and run in opposite
                                    // directions: b's corner 0 sits on c's corner 3 and b's corner
                                    // 3 on c's corner 0. The last segment of c's side 2 is joined
                                    // to the first segment of b's side 0, and the last segment of
                                    // b's side 2 to the first of c's side 0.
                                    WallSegment leftSide2 = b.WallSides[0].Segments[0];
                                    WallSegment rightSide2 = c.WallSides[2].Segments[c.WallSides[2].Segments.Count - 1];
                                    Join(rightSide2, leftSide2);
                                    leftSide2 = b.WallSides[2].Segments[b.WallSides[2].Segments.Count - 1];
                                    rightSide2 = c.WallSides[0].Segments[0];
                                    Join(leftSide2, rightSide2);
                                    // Both beginning caps now lie inside the merged outline, so
                                    // they are emptied instead of being joined.
                                    b.WallSides[3].Segments.Clear();
                                    c.WallSides[3].Segments.Clear();
                                    return true;
                                }
                                // If only one corner pair matches, nothing is changed and the code
                                // falls to the return false after the switch.
                                break;

                            // b and c's end points are intersecting
                            case IntersectionLocation.End:
                                // they are parallel
                                if (b.TopViewEdges[0].NearEqual(c.TopViewEdges[1]) && b.TopViewEdges[3].NearEqual(c.TopViewEdges[2]))
                                {
                                    // b begins where c ends and both run the same way: b's corners
                                    // 0 and 3 sit on c's corners 1 and 2. Each long side continues
                                    // into the long side with the same index. Side 0 flows from c
                                    // into b and side 2 from b into c, because side 2 is read in
                                    // reverse. Then b's beginning cap and c's end cap are emptied.
                                    WallSegment leftSide = b.WallSides[0].Segments[0];
                                    WallSegment rightSide = c.WallSides[0].Segments[c.WallSides[0].Segments.Count - 1];
                                    Join(rightSide, leftSide);
                                    leftSide = b.WallSides[2].Segments[b.WallSides[2].Segments.Count - 1];
                                    rightSide = c.WallSides[2].Segments[0];
                                    Join(leftSide, rightSide);
                                    b.WallSides[3].Segments.Clear();
                                    c.WallSides[1].Segments.Clear();
                                    return true;
                                }
                                break;
                        }

                        break;

                    // b meets c with its end, so b's corners 1 and 2 take the place of 0 and 3.
                    case IntersectionLocation.End:
                        switch (intersectionLocation2)
                        {
                            // b and c's end points are intersecting
                            case IntersectionLocation.Beginning:
                                // they are parallel
                                if (b.TopViewEdges[1].NearEqual(c.TopViewEdges[0]) && b.TopViewEdges[2].NearEqual(c.TopViewEdges[3]))
                                {
                                    // This mirrors the previous case. b ends where c begins, so
                                    // c's side 2 runs into b's side 2 and b's side 0 runs into c's
                                    // side 0. Then b's end cap and c's beginning cap are emptied.
                                    WallSegment leftSide = b.WallSides[2].Segments[0];
                                    WallSegment rightSide = c.WallSides[2].Segments[c.WallSides[2].Segments.Count - 1];
                                    Join(rightSide, leftSide);
                                    leftSide = b.WallSides[0].Segments[b.WallSides[0].Segments.Count - 1];
                                    rightSide = c.WallSides[0].Segments[0];
                                    Join(leftSide, rightSide);
                                    b.WallSides[1].Segments.Clear();
                                    c.WallSides[3].Segments.Clear();
                                    return true;
                                }

                                break;

                            // b and c's end points are intersecting
                            case IntersectionLocation.End:
                                // they are parallel
                                if (b.TopViewEdges[1].NearEqual(c.TopViewEdges[2]) && b.TopViewEdges[2].NearEqual(c.TopViewEdges[1]))
                                {
                                    // Both walls end at the shared point and face each other: b's
                                    // corner 1 sits on c's corner 2 and b's corner 2 on c's corner
                                    // 1. Because the walls run opposite ways, c's side 0 leads
                                    // into b's side 2 and b's side 0 leads into c's side 2. Both
                                    // end caps are emptied.
                                    WallSegment leftSide = b.WallSides[2].Segments[0];
                                    WallSegment rightSide = c.WallSides[0].Segments[c.WallSides[0].Segments.Count - 1];
                                    Join(rightSide, leftSide);
                                    leftSide = b.WallSides[0].Segments[b.WallSides[0].Segments.Count - 1];
                                    rightSide = c.WallSides[2].Segments[0];
                                    Join(leftSide, rightSide);
                                    b.WallSides[1].Segments.Clear();
                                    c.WallSides[1].Segments.Clear();
                                    return true;
                                }

                                break;
                        }

                        break;
                }

                // The thickness is equal but the corners did not match exactly. Nothing has been
                // changed.
                return false;
            }

            // From here on the walls must be parallel within the tolerance dlz, running either the
            // same way or the opposite way. Walls at an angle are not handled by this method and
            // return false.
            if (!b.Direction.NearEqual(c.Direction, dlz) && !b.Direction.NearEqual(c.Direction.Inverted(), dlz))
                return false;

            // For each location pair, four tests are tried in order: one long side flush and the
            // other not, the opposite long side flush and the first not, b's cap lying within c's
            // cap, and c's cap lying within b's cap. The first test that matches wins. In the
            // first two tests, the negated NearEqual keeps a full corner match out of these
            // branches.
            switch (intersectionLocation)
            {
                // b and c's end points are intersecting
                case IntersectionLocation.Beginning:
                    switch (intersectionLocation2)
                    {
                        // b and c's end points are intersecting
                        case IntersectionLocation.Beginning:
                            // b's corner 0 meets c's corner 3, but b's corner 3 differs from c's
                            // corner 0. So the walls share the line of one long side and differ in
                            // thickness. That shared side is joined first: c's side 2 runs into
                            // b's side 0.
                            if (b.TopViewEdges[0].NearEqual(c.TopViewEdges[3]) &&
                                !b.TopViewEdges[3].NearEqual(c.TopViewEdges[0]))
                            {
                                WallSegment leftSide = b.WallSides[0].Segments[0];
                                WallSegment rightSide = c.WallSides[2].Segments[c.WallSides[2].Segments.Count - 1];
                                Join(rightSide, leftSide);

                                // The thinner wall's beginning cap is removed, and the thicker
                                // wall's cap is shortened to meet the thinner wall's other long
                                // side. Example: with b.Thickness 0.1 and c.Thickness 0.25, this
                                // branch runs, c's cap segment is made to start at the end of b's
                                // side 2, and b's cap is cleared. Thicknesses that are equal
                                // within NearEqual never reach this point.
                                if (b.Thickness < c.Thickness)
                                {
                                    leftSide = b.WallSides[2].Segments[b.WallSides[2].Segments.Count - 1];
                                    rightSide = c.WallSides[3].Segments[0];
                                    // Moving the start of c's cap onto the end of b's side 2
                                    // closes the gap between the two segments before they are
                                    // linked.
                                    rightSide.p1.CopyValuesFrom(leftSide.p2);
                                    Join(leftSide, rightSide);
                                    b.WallSides[3].Segments.Clear();
                                }
                                else
                                {
                                    // b is not thinner, so its own cap is kept instead. The cap's
                                    // end point is moved onto the start of c's side 0 and linked
                                    // to it, and c's beginning cap is cleared.
                                    leftSide = b.WallSides[3].Segments[0];
                                    rightSide = c.WallSides[0].Segments[0];
                                    leftSide.p2.CopyValuesFrom(rightSide.p1);
                                    Join(leftSide, rightSide);
                                    c.WallSides[3].Segments.Clear();
                                }

                                return true;
                            }

                            // they also could be parallel from the other direction
                            if (b.TopViewEdges[3].NearEqual(c.TopViewEdges[0]) && !b.TopViewEdges[0].NearEqual(c.TopViewEdges[3]))
                            {
                                // This is the mirrored flush test: b's corner 3 sits on c's corner
                                // 0, so b's side 2 and c's side 0 share a line and are joined
                                // first.
                                WallSegment rightSide = b.WallSides[2].Segments[b.WallSides[2].Segments.Count - 1];
                                WallSegment leftSide = c.WallSides[0].Segments[0];
                                Join(rightSide, leftSide);

                                // If b is thinner, c's beginning cap takes its end point from the
                                // start of b's side 0 and is linked ahead of it, and b's cap is
                                // cleared. Otherwise b's cap takes its start from the end of c's
                                // side 2, and c's cap is cleared.
                                if (b.Thickness < c.Thickness)
                                {
                                    rightSide = b.WallSides[0].Segments[0];
                                    leftSide = c.WallSides[3].Segments[0];
                                    leftSide.p2.CopyValuesFrom(rightSide.p1);
                                    Join(leftSide, rightSide);
                                    b.WallSides[3].Segments.Clear();
                                }
                                else
                                {
                                    rightSide = b.WallSides[3].Segments[0];
                                    leftSide = c.WallSides[2].Segments[c.WallSides[2].Segments.Count - 1];
                                    rightSide.p1.CopyValuesFrom(leftSide.p2);
                                    Join(leftSide, rightSide);
                                    c.WallSides[3].Segments.Clear();
                                }

                                return true;
                            }

                            // if segments are not the same, but intersection between the wall edges
                            if (b.TopViewEdges[0].OnLineSegment(c.TopViewEdges[0], c.TopViewEdges[3], false) &&
                                b.TopViewEdges[3].OnLineSegment(c.TopViewEdges[0], c.TopViewEdges[3], false))
                            {
                                // b's beginning corners 0 and 3 both lie on c's beginning edge,
                                // between c's corners 0 and 3, so b's cap sits within c's cap. c's
                                // cap is split around b. Its first piece is made to end at b's
                                // side 0. A second piece is made to start where b's side 2 ends.
                                // leftSide1 and rightSide2 are b's long-side segments at its
                                // beginning. rightSide1 and leftSide2 are the first and last
                                // segments of c's cap.
                                bool segExist = false;
                                WallSegment leftSide1 = GetWallSide(b, 0, isBegin: true);
                                WallSegment rightSide2 = GetWallSide(b, 2, isBegin: false);
                                WallSegment rightSide1 = GetWallSide(c, 3, isBegin: true);
                                WallSegment leftSide2 = GetWallSide(c, 3, isBegin: false);

                                // if it is not described in the wall structure
                                if (leftSide2 == null || ReferenceEquals(leftSide2, rightSide1))
                                {
                                    // When c's cap has a single segment, both lookups return the
                                    // same object, or null for the last one. A new segment is
                                    // built from it to act as the second piece, and segExist
                                    // records that this piece still has to be added to c's cap
                                    // list. It is built before rightSide1's end point is
                                    // overwritten below.
                                    leftSide2 = new WallSegment(rightSide1);
                                    segExist = true;
                                }

                                // apply merging
                                rightSide1.p2.CopyValuesFrom(leftSide1.p1);
                                // rightSide1 now ends at the start of b's side 0 and is linked
                                // ahead of it. Next, the second cap piece is made to start where
                                // b's side 2 ends and is linked after it.
                                Join(rightSide1, leftSide1);
                                leftSide2.p1.CopyValuesFrom(rightSide2.p2);
                                Join(rightSide2, leftSide2);
                                
                                // b's cap now lies inside c and is emptied. A newly built second
                                // piece is appended to c's cap, after the first piece.
                                b.WallSides[3].Segments.Clear();
                                if (segExist)
                                {
                                    c.WallSides[3].Segments.Add(leftSide2);
                                }
                                return true;
                            }

                            // other possibility for penetration: from the other direction
                            if (c.TopViewEdges[0].OnLineSegment(b.TopViewEdges[0], b.TopViewEdges[3], false) &&
                                c.TopViewEdges[3].OnLineSegment(b.TopViewEdges[0], b.TopViewEdges[3], false))
                            {
                                // Here c's beginning corners lie on b's beginning edge, so the
                                // roles swap and b's cap is split around c. leftSide1 is the last
                                // segment of b's cap and rightSide1 is the first.
                                bool segExist = false;
                                WallSegment leftSide1 = GetWallSide(b, 3, isBegin: false);
                                WallSegment rightSide1 = GetWallSide(b, 3, isBegin: true);

                                if (rightSide1 == null || ReferenceEquals(rightSide1, leftSide1))
                                {
                                    // When b's cap has one segment, a new first piece is made from
                                    // it and linked after the segment that came before the old
                                    // one. This keeps b's outline chain connected, since the old
                                    // segment is relinked to c below.
                                    rightSide1 = new WallSegment(leftSide1);
                                    Join(leftSide1.Previous, rightSide1);
                                    segExist = true;
                                }

                                WallSegment leftSide2 = GetWallSide(c, 2, isBegin: false);
                                WallSegment rightSide2 = GetWallSide(c, 0, isBegin: true);
                                // The old last piece is made to start at the end of c's side 2 and
                                // follows it. The first piece is made to end at the start of c's
                                // side 0 and leads into it. Together they route b's cap around c's
                                // outline.
                                leftSide1.p1.CopyValuesFrom(leftSide2.p2);
                                Join(leftSide2, leftSide1);
                                rightSide1.p2.CopyValuesFrom(rightSide2.p1);
                                Join(rightSide1, rightSide2);

                                // c's cap lies within b and is emptied. A newly made piece is
                                // inserted at index 0 because it is the first part of b's cap.
                                c.WallSides[3].Segments.Clear();
                                if (segExist)
                                {
                                    b.WallSides[3].Segments.Insert(0, rightSide1);
                                }
                                return true;
                            }

                            break;

                        // b and c's end points are intersecting
                        case IntersectionLocation.End:
                            // they are parallel
                            if (b.TopViewEdges[0].NearEqual(c.TopViewEdges[1]) &&
                                !b.TopViewEdges[3].NearEqual(c.TopViewEdges[2]))
                            {
                                // b begins where c ends and both run the same way. The flush side
                                // is side 0, since b's corner 0 sits on c's corner 1, so c's last
                                // side 0 segment is joined into b's first side 0 segment.
                                WallSegment leftSide = b.WallSides[0].Segments[0];
                                WallSegment rightSide = c.WallSides[0].Segments[c.WallSides[0].Segments.Count - 1];
                                Join(rightSide, leftSide);


                                // If b is thinner, c's end cap is made to start at the end of b's
                                // side 2, and b's beginning cap is cleared. Otherwise b's
                                // beginning cap is made to end at the start of c's side 2, and c's
                                // end cap is cleared.
                                if (b.Thickness < c.Thickness)
                                {
                                    leftSide = b.WallSides[2].Segments[b.WallSides[2].Segments.Count - 1];
                                    rightSide = c.WallSides[1].Segments[0];
                                    rightSide.p1.CopyValuesFrom(leftSide.p2);
                                    Join(leftSide, rightSide);
                                    b.WallSides[3].Segments.Clear();
                                }
                                else
                                {
                                    leftSide = b.WallSides[3].Segments[0];
                                    rightSide = c.WallSides[2].Segments[0];
                                    leftSide.p2.CopyValuesFrom(rightSide.p1);
                                    Join(leftSide, rightSide);
                                    c.WallSides[1].Segments.Clear();
                                }

                                return true;
                            }

                            // if rightside of first intersects with leftside of second
                            if (b.TopViewEdges[3].NearEqual(c.TopViewEdges[2]) &&
                                !b.TopViewEdges[0].NearEqual(c.TopViewEdges[1]))
                            {
                                // The flush side is side 2 here, since b's corner 3 sits on c's
                                // corner 2. b's last side 2 segment runs into c's first side 2
                                // segment.
                                WallSegment rightSide2 = b.WallSides[2].Segments[b.WallSides[2].Segments.Count - 1];
                                WallSegment rightSide1 = c.WallSides[2].Segments[0];
                                Join(rightSide2, rightSide1);

                                // If b is thinner, c's end cap is made to end at the start of b's
                                // side 0 and is linked before it. Otherwise b's beginning cap
                                // takes its start from the end of c's side 0, and c's end cap is
                                // cleared.
                                if (b.Thickness < c.Thickness)
                                {
                                    rightSide2 = b.WallSides[0].Segments[0];
                                    rightSide1 = c.WallSides[1].Segments[0];
                                    rightSide1.p2.CopyValuesFrom(rightSide2.p1);
                                    Join(rightSide1, rightSide2);
                                    b.WallSides[3].Segments.Clear();
                                }
                                else
                                {
                                    rightSide2 = b.WallSides[3].Segments[0];
                                    rightSide1 = c.WallSides[0].Segments[c.WallSides[0].Segments.Count - 1];
                                    rightSide2.p1.CopyValuesFrom(rightSide1.p2);
                                    Join(rightSide1, rightSide2);
                                    c.WallSides[1].Segments.Clear();
                                }
                                return true;
                            }

                            // if segments are not the same, but intersection between the wall edges
                            if (b.TopViewEdges[0].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2], false) &&
                                b.TopViewEdges[3].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2], false))
                            {
                                // b's beginning corners lie on c's end edge (corners 1 to 2), so
                                // c's end cap is split around b. leftSide2 and rightSide2 are the
                                // first and last segments of that cap. If the cap has a single
                                // segment, a new second piece is built from it, as in the
                                // beginning case.
                                bool segExist = false;
                                WallSegment leftSide1 = GetWallSide(b, 0, isBegin: true);
                                WallSegment rightSide1 = GetWallSide(b, 2, isBegin: false);
                                WallSegment leftSide2 = GetWallSide(c, 1, isBegin: true);
                                WallSegment rightSide2 = GetWallSide(c, 1, isBegin: false);

                                if (rightSide2 == null || ReferenceEquals(rightSide2, leftSide2))
                                {
                                    rightSide2 = new WallSegment(leftSide2);
                                    segExist = true;
                                }

                                // The first piece of c's end cap is made to end at the start of
                                // b's side 0. The second piece is made to start at the end of b's
                                // side 2. Then b's beginning cap is cleared, and any new piece is
                                // appended to c's end cap.
                                leftSide2.p2.CopyValuesFrom(leftSide1.p1);
                                Join(leftSide2, leftSide1);
                                rightSide2.p1.CopyValuesFrom(rightSide1.p2);
                                Join(rightSide1, rightSide2);

                                b.WallSides[3].Segments.Clear();
                                if (segExist)
                                {
                                    c.WallSides[1].Segments.Add(rightSide2);
                                }
                                return true;
                            }

                            // other possibility for penetration: from the other direction
                            if (c.TopViewEdges[1].OnLineSegment(b.TopViewEdges[3], b.TopViewEdges[0], false) &&
                                c.TopViewEdges[2].OnLineSegment(b.TopViewEdges[3], b.TopViewEdges[0], false))
                            {
                                // c's end corners lie on b's beginning edge, so b's beginning cap
                                // is split around c. When the cap has one segment, a new first
                                // piece is made and linked after the old segment's Previous. The
                                // old piece then follows c's side 0, and the new piece leads into
                                // c's side 2.
                                bool segExist = false;
                                WallSegment rightSide1 = GetWallSide(b, 3, isBegin: false);
                                WallSegment rightSide2 = GetWallSide(b, 3, isBegin: true);
                                if (rightSide2 == null || ReferenceEquals(rightSide2, rightSide1))
                                {
                                    rightSide2 = new WallSegment(rightSide1);
                                    Join(rightSide1.Previous, rightSide2);
                                    segExist = true;
                                }

                                WallSegment leftSide2 = GetWallSide(c, 0, isBegin: false);
                                WallSegment leftSide1 = GetWallSide(c, 2, isBegin: true);
                                rightSide1.p1.CopyValuesFrom(leftSide2.p2);
                                Join(leftSide2, rightSide1);
                                rightSide2.p2.CopyValuesFrom(leftSide1.p1);
                                Join(rightSide2, leftSide1);

                                // c's end cap is covered by b and is emptied. A newly made piece
                                // becomes the first entry of b's beginning cap.
                                c.WallSides[1].Segments.Clear();
                                if (segExist)
                                {
                                    b.WallSides[3].Segments.Insert(0, rightSide2);
                                }
                                return true;
                            }

                            break;
                    }

                    break;

                // The same four tests are run for b's end: b's corners 1 and 2 and cap side 1 take
                // the place of corners 0 and 3 and cap side 3.
                case IntersectionLocation.End:
                    switch (intersectionLocation2)
                    {
                        // b and c's end points are intersecting
                        case IntersectionLocation.Beginning:
                            if (b.TopViewEdges[1].NearEqual(c.TopViewEdges[0]) &&
                                !b.TopViewEdges[2].NearEqual(c.TopViewEdges[3]))
                            {
                                // b ends where c begins. The flush side is side 0, since b's
                                // corner 1 sits on c's corner 0, so b's last side 0 segment runs
                                // into c's first side 0 segment.
                                WallSegment leftSide2 = b.WallSides[0].Segments[b.WallSides[0].Segments.Count - 1];
                                WallSegment leftSide1 = c.WallSides[0].Segments[0];
                                Join(leftSide2, leftSide1);

                                // If b is thinner, c's beginning cap is made to end at the start
                                // of b's side 2, and b's end cap is cleared. Otherwise b's end cap
                                // is made to start at the end of c's side 2, and c's beginning cap
                                // is cleared.
                                if (b.Thickness < c.Thickness)
                                {
                                    leftSide2 = b.WallSides[2].Segments[0];
                                    leftSide1 = c.WallSides[3].Segments[0];
                                    leftSide1.p2.CopyValuesFrom(leftSide2.p1);
                                    Join(leftSide1, leftSide2);
                                    b.WallSides[1].Segments.Clear();
                                }
                                else
                                {
                                    leftSide2 = b.WallSides[1].Segments[0];
                                    leftSide1 = c.WallSides[2].Segments[c.WallSides[2].Segments.Count - 1];
                                    leftSide2.p1.CopyValuesFrom(leftSide1.p2);
                                    Join(leftSide1, leftSide2);
                                    c.WallSides[3].Segments.Clear();
                                }

                                return true;
                            }

                            // if rightside of first intersects with leftside of second
                            if (b.TopViewEdges[2].NearEqual(c.TopViewEdges[3]) &&
                                (!b.TopViewEdges[1].NearEqual(c.TopViewEdges[0])))
                            {
                                // The flush side is side 2, since b's corner 2 sits on c's corner
                                // 3. c's last side 2 segment runs into b's first side 2 segment.
                                WallSegment rightSide = b.WallSides[2].Segments[0];
                                WallSegment leftSide = c.WallSides[2].Segments[c.WallSides[2].Segments.Count - 1];
                                Join(leftSide, rightSide);

                                // If b is thinner, c's beginning cap is made to start at the end
                                // of b's side 0 and follows it. Otherwise b's end cap is made to
                                // end at the start of c's side 0 and leads into it.
                                if (b.Thickness < c.Thickness)
                                {
                                    rightSide = b.WallSides[0].Segments[b.WallSides[0].Segments.Count - 1];
                                    leftSide = c.WallSides[3].Segments[0];
                                    leftSide.p1.CopyValuesFrom(rightSide.p2);
                                    Join(rightSide, leftSide);
                                    b.WallSides[1].Segments.Clear();
                                }
                                else
                                {
                                    rightSide = b.WallSides[1].Segments[0];
                                    leftSide = c.WallSides[0].Segments[0];
                                    rightSide.p2.CopyValuesFrom(leftSide.p1);
                                    Join(rightSide, leftSide);
                                    c.WallSides[3].Segments.Clear();
                                }
                                
                                return true;
                            }

                            // if segments are not the same, but intersection between the wall edges
                            if (b.TopViewEdges[1].OnLineSegment(c.TopViewEdges[0], c.TopViewEdges[3], false) &&
                                b.TopViewEdges[2].OnLineSegment(c.TopViewEdges[0], c.TopViewEdges[3], false))
                            {
                                // b's end corners lie on c's beginning edge, so c's beginning cap
                                // is split. Its first piece leads into b's side 2. Its second
                                // piece, newly built if the cap had only one segment, follows b's
                                // side 0. b's end cap is cleared.
                                bool segExist = false;
                                WallSegment rightSide2 = GetWallSide(b, 2, isBegin: true);
                                WallSegment rightSide1 = GetWallSide(b, 0, isBegin: false);
                                WallSegment leftSide1 = GetWallSide(c, 3, isBegin: true);
                                WallSegment leftSide2 = GetWallSide(c, 3, isBegin: false);

                                if (leftSide2 == null || ReferenceEquals(leftSide2, leftSide1))
                                {
                                    leftSide2 = new WallSegment(leftSide1);
                                    segExist = true;
                                }

                                leftSide1.p2.CopyValuesFrom(rightSide2.p1);
                                Join(leftSide1, rightSide2);
                                leftSide2.p1.CopyValuesFrom(rightSide1.p2);
                                Join(rightSide1, leftSide2);

                                b.WallSides[1].Segments.Clear();
                                if (segExist)
                                {
                                    c.WallSides[3].Segments.Add(leftSide2);
                                }
                                return true;
                            }

                            // other possibility for penetration: from the other direction
                            if (c.TopViewEdges[0].OnLineSegment(b.TopViewEdges[1], b.TopViewEdges[2], false) &&
                                c.TopViewEdges[3].OnLineSegment(b.TopViewEdges[1], b.TopViewEdges[2], false))
                            {
                                // c's beginning corners lie on b's end edge, so b's end cap is
                                // split. Its last piece follows c's side 2, and its first piece
                                // leads into c's side 0. A new first piece is made, as before,
                                // when the cap has one segment.
                                bool segExist = false;
                                WallSegment rightSide1 = GetWallSide(b, 1, isBegin: false);
                                WallSegment rightSide2 = GetWallSide(b, 1, isBegin: true);

                                if (rightSide2 == null || ReferenceEquals(rightSide2, rightSide1))
                                {
                                    rightSide2 = new WallSegment(rightSide1);
                                    Join(rightSide1.Previous, rightSide2);
                                    segExist = true;
                                }

                                WallSegment leftSide1 = GetWallSide(c, 2, isBegin: false);
                                WallSegment leftSide2 = GetWallSide(c, 0, isBegin: true);
                                rightSide1.p1.CopyValuesFrom(leftSide1.p2);
                                Join(leftSide1, rightSide1);
                                rightSide2.p2.CopyValuesFrom(leftSide2.p1);
                                Join(rightSide2, leftSide2);

                                // c's beginning cap is covered by b and is emptied. Any new piece
                                // is inserted at the front of b's end cap.
                                c.WallSides[3].Segments.Clear();
                                if (segExist)
                                {
                                    b.WallSides[1].Segments.Insert(0, rightSide2);
                                }
                                return true;

                            }

                            break;

                        // b and c's end points are intersecting
                        case IntersectionLocation.End:
                            // Both walls end here and run in opposite directions. The flush side
                            // is where b's corner 1 meets c's corner 2, so b's last side 0 segment
                            // runs into c's first side 2 segment.
                            if (b.TopViewEdges[1].NearEqual(c.TopViewEdges[2]) &&
                                !b.TopViewEdges[2].NearEqual(c.TopViewEdges[1]))
                            {
                                WallSegment leftSide2 = b.WallSides[0].Segments[b.WallSides[0].Segments.Count - 1];
                                WallSegment rightSide2 = c.WallSides[2].Segments[0];
                                Join(leftSide2, rightSide2);
                                // If b is thinner, c's end cap is made to end at the start of b's
                                // side 2, and b's end cap is cleared. Otherwise b's end cap is
                                // made to start at the end of c's side 0, and c's end cap is
                                // cleared.
                                if (b.Thickness < c.Thickness)
                                {
                                    leftSide2 = b.WallSides[2].Segments[0];
                                    rightSide2 = c.WallSides[1].Segments[0];
                                    rightSide2.p2.CopyValuesFrom(leftSide2.p1);
                                    Join(rightSide2, leftSide2);
                                    b.WallSides[1].Segments.Clear();
                                }
                                else
                                {
                                    leftSide2 = b.WallSides[1].Segments[0];
                                    rightSide2 = c.WallSides[0].Segments[c.WallSides[0].Segments.Count - 1];
                                    leftSide2.p1.CopyValuesFrom(rightSide2.p2);
                                    Join(rightSide2, leftSide2);
                                    c.WallSides[1].Segments.Clear();
                                }

                                return true;
                            }

                            // if rightside of first intersects with leftside of second
                            if (b.TopViewEdges[2].NearEqual(c.TopViewEdges[1]) &&
                                !b.TopViewEdges[1].NearEqual(c.TopViewEdges[2]))
                            {
                                // The flush side is where b's corner 2 meets c's corner 1, so c's
                                // last side 0 segment runs into b's first side 2 segment.
                                WallSegment rightSide2 = b.WallSides[2].Segments[0];
                                WallSegment leftSide2 = c.WallSides[0].Segments[c.WallSides[0].Segments.Count - 1];
                                Join(leftSide2, rightSide2);

                                // If b is thinner, c's end cap is made to start at the end of b's
                                // side 0. Otherwise b's end cap is made to end at the start of c's
                                // side 2.
                                if (b.Thickness < c.Thickness)
                                {
                                    rightSide2 = b.WallSides[0].Segments[b.WallSides[0].Segments.Count - 1];
                                    leftSide2 = c.WallSides[1].Segments[0];
                                    leftSide2.p1.CopyValuesFrom(rightSide2.p2);
                                    Join(rightSide2, leftSide2);
                                    b.WallSides[1].Segments.Clear();
                                }
                                else
                                {
                                    rightSide2 = b.WallSides[1].Segments[0];
                                    leftSide2 = c.WallSides[2].Segments[0];
                                    rightSide2.p2.CopyValuesFrom(leftSide2.p1);
                                    Join(rightSide2, leftSide2);
                                    c.WallSides[1].Segments.Clear();
                                }

                                return true;
                            }

                            // if segments are not the same, but intersection between the wall edges
                            if (b.TopViewEdges[1].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2], false) &&
                                b.TopViewEdges[2].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2], false))
                            {
                                // b's end corners lie on c's end edge, so c's end cap is split.
                                // Its first piece leads into b's side 2, and its second piece
                                // follows b's side 0. b's end cap is cleared, and any new piece is
                                // appended to c's end cap.
                                bool segExist = false;
                                WallSegment rightSide1 = GetWallSide(b, 2, isBegin: true);
                                WallSegment rightSide2 = GetWallSide(b, 0, isBegin: false);
                                WallSegment leftSide1 = GetWallSide(c, 1, isBegin: true);
                                WallSegment leftSide2 = GetWallSide(c, 1, isBegin: false);

                                if (leftSide2 == null || ReferenceEquals(leftSide2, leftSide1))
                                {
                                    leftSide2 = new WallSegment(leftSide1);
                                    segExist = true;
                                }

                                leftSide1.p2.CopyValuesFrom(rightSide1.p1);
                                Join(leftSide1, rightSide1);
                                leftSide2.p1.CopyValuesFrom(rightSide2.p2);
                                Join(rightSide2, leftSide2);

                                b.WallSides[1].Segments.Clear();
                                if (segExist)
                                {
                                    c.WallSides[1].Segments.Add(leftSide2);
                                }
                                return true;
                            }

                            // other possibility for penetration: from the other direction
                            if (c.TopViewEdges[1].OnLineSegment(b.TopViewEdges[1], b.TopViewEdges[2], false) &&
                                c.TopViewEdges[2].OnLineSegment(b.TopViewEdges[1], b.TopViewEdges[2], false))
                            {
                                // c's end corners lie on b's end edge, so b's end cap is split.
                                // Its last piece follows c's side 0, and its first piece, new if
                                // needed, leads into c's side 2. c's end cap is then cleared.
                                bool segExist = false;
                                WallSegment rightSide1 = GetWallSide(b, 1, isBegin: false);
                                WallSegment rightSide2 = GetWallSide(b, 1, isBegin: true);

                                if (rightSide2 == null || ReferenceEquals(rightSide2, rightSide1))
                                {
                                    rightSide2 = new WallSegment(rightSide1);
                                    Join(rightSide1.Previous, rightSide2);
                                    segExist = true;
                                }

                                WallSegment leftSide1 = GetWallSide(c, 0, isBegin: false);
                                WallSegment leftSide2 = GetWallSide(c, 2, isBegin: true);
                                rightSide1.p1.CopyValuesFrom(leftSide1.p2);
                                Join(leftSide1, rightSide1);
                                rightSide2.p2.CopyValuesFrom(leftSide2.p1);
                                Join(rightSide2, leftSide2);

                                c.WallSides[1].Segments.Clear();
                                if (segExist)
                                {
                                    b.WallSides[1].Segments.Insert(0, rightSide2);
                                }
                                return true;
                            }

                            break;
                    }

                    break;
            }

            // The walls are parallel, but no corner test matched. Neither wall has been changed.
            return false;
        }
    }
}
