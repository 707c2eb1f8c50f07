/*
 * Joins the side outlines of two walls where one meets the other, by splitting segments and
 * relinking the Previous/Next chains of their sides through the crossing points.
 * FindSegmentIntersectWall handles one wall's end landing between the ends of another. It tests
 * the arriving wall's two side segments against sides 0 and 2 of the crossed wall. Depending on
 * which tests hit, it splits one crossed segment, empties one side of the arriving wall (3 at its
 * beginning, 1 at its end) and routes the chain through the crossings. Four hits go to
 * MakeIntersectionBetweenTwoWalls, which cuts both sides of both walls at four corner points and
 * rebuilds their edges; ConnectDivideRoomWallEnd joins a wall end to another wall's side at the
 * bare center-line endpoint when a DivideRoomWall is involved.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Wall
{
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Needs right met between its ends and left met at its beginning or end; any other pairing
        /// returns false at once. A true result means the chains were relinked here or by a
        /// delegate. A false can come before any change, or, in the single-hit branches, after
        /// right's segment has already been split and left's side emptied.
        /// </summary>
        private static bool FindSegmentIntersectWall(BaseWall left, IntersectionLocation leftLoc, BaseWall right, IntersectionLocation rightLoc)
        {
            // Both guards run before any change, so a false from here leaves both walls as they
            // were.
            if (rightLoc != IntersectionLocation.Between) return false;
            if (leftLoc == IntersectionLocation.Between) return false;

            // A DivideRoomWall being crossed takes its own path; everything below works with
            // right's sides 0 and 2.
            if (right is DivideRoomWall) return FindSegmentIntersectWall_DivideRoomWall(left, leftLoc, right, rightLoc);

            // These are the segments on left's sides 0 and 2 at the meeting end; the names follow
            // side order, so in the End case leftSegmentBeginning is still side 0.
            WallSegment leftSegmentBeginning = null;
            WallSegment leftSegmentEnd = null;

            // Segments 0 and 1 lie on right's side 0, and 2 and 3 lie on side 2. Even numbers pair
            // with the left segment fetched with true, odd numbers with the other one, and
            // interPtN holds the matching crossing.
            WallSegment rightSegment0 = null;
            WallSegment rightSegment1 = null;
            WallSegment rightSegment2 = null;
            WallSegment rightSegment3 = null;

            // Filled through the ref arguments of FindSegmentIntersectWorld, or later from a line
            // intersection when a probe misses.
            Vector2 interPt0 = new Vector2();
            Vector2 interPt1 = new Vector2();
            Vector2 interPt2 = new Vector2();
            Vector2 interPt3 = new Vector2();
            // Between was excluded above, so only these two cases do work; anything else falls to
            // the final return false.
            switch (leftLoc)
            {
                case IntersectionLocation.Beginning:
                    // At the beginning, side 0 is fetched with true and side 2 with false; the End
                    // case swaps the flags, and with them which left segment the even probes use.
                    leftSegmentBeginning = GetSegmentAtBeginning(left, 0, true);
                    leftSegmentEnd = GetSegmentAtBeginning(left, 2, false);

                    // Each left segment is tested against both of right's sides; the last argument
                    // is false for the probes with leftSegmentBeginning and true for those with
                    // leftSegmentEnd.
                    rightSegment0 = FindSegmentIntersectWorld(right, 0, leftSegmentBeginning, ref interPt0, false);
                    rightSegment1 = FindSegmentIntersectWorld(right, 0, leftSegmentEnd, ref interPt1, true);
                    rightSegment2 = FindSegmentIntersectWorld(right, 2, leftSegmentBeginning, ref interPt2, false);
                    rightSegment3 = FindSegmentIntersectWorld(right, 2, leftSegmentEnd, ref interPt3, true);

                    // Both left sides reach both right sides, so the four-corner routine does the
                    // whole join instead of a one-sided split.
                    if (rightSegment0 != null && rightSegment1 != null && rightSegment2 != null && rightSegment3 != null)
                    {
                        return MakeIntersectionBetweenTwoWalls(left, leftLoc, right, rightLoc);
                    }
                    else
                    {
                        // Both probes from leftSegmentBeginning hit, so the split goes on
                        // whichever right side that segment reaches farther along; missing odd
                        // crossings are filled first.
                        if (rightSegment0 != null && rightSegment2 != null)
                        {
                            // When left side 2 misses a right side, its crossing is found by
                            // extending the lines, as in the single-hit cases below.
                            if (rightSegment1 == null)
                            {
                                Intersection2.LineIntersectionResult lr1 = Intersection2.IntersectionTwoLines(leftSegmentEnd, rightSegment0);
                                if (!lr1.Hit) return false;
                                interPt1 = lr1.IntersectionPoint;
                            }
                            if (rightSegment3 == null)
                            {
                                Intersection2.LineIntersectionResult lr3 = Intersection2.IntersectionTwoLines(leftSegmentEnd, rightSegment2);
                                if (!lr3.Hit) return false;
                                interPt3 = lr3.IntersectionPoint;
                            }

                            // Side 3 of left is emptied only after both filled crossings
                            // succeeded; from here the chain links left's sides 0 and 2 directly
                            // with right's segments.
                            left.WallSides[3].Segments.Clear();

                            // Measured from leftSegmentBeginning.p1: with p1 at (0,0), interPt0 at
                            // (0,1) and interPt2 at (0,3), d1 = 1 and d2 = 3, so side 2 is split;
                            // on a tie side 0 is used.
                            double d1 = leftSegmentBeginning.p1.GetDistanceTo(interPt0);
                            double d2 = leftSegmentBeginning.p1.GetDistanceTo(interPt2);
                            if (d2 > d1)
                            {
                                // Split pattern used throughout: a copy of the hit segment is
                                // inserted just before it in its side's list and the predecessor
                                // is linked to the copy. The copy is then paired with one left
                                // segment and the original with the other.
                                WallSegment newRightSegment = new WallSegment(rightSegment2.WallSide, rightSegment2.p1, rightSegment2.p2);
                                rightSegment2.WallSide.Segments.Insert(rightSegment2.WallSide.Segments.IndexOf(rightSegment2), newRightSegment);
                                WallSegment prevSeg = rightSegment2.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                // Both joins on the chosen side use that side's two crossings:
                                // interPt2 with leftSegmentBeginning and interPt3 with
                                // leftSegmentEnd.
                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt2);
                                SetNextPrev(leftSegmentEnd, rightSegment2, interPt3);
                            }
                            else
                            {
                                // Side 0 is nearer or equally near, so rightSegment0 is split
                                // instead, with crossings interPt0 and interPt1.
                                WallSegment newRightSegment = new WallSegment(rightSegment0.WallSide, rightSegment0.p1, rightSegment0.p2);
                                rightSegment0.WallSide.Segments.Insert(rightSegment0.WallSide.Segments.IndexOf(rightSegment0), newRightSegment);
                                WallSegment prevSeg = rightSegment0.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt0);
                                SetNextPrev(leftSegmentEnd, rightSegment0, interPt1);
                            }

                            return true;
                        }
                        else if (rightSegment1 != null && rightSegment3 != null)
                        {
                            // Emptied before any split, as in the branch above.
                            left.WallSides[3].Segments.Clear();

                            double d1 = leftSegmentEnd.p1.GetDistanceTo(interPt1);
                            double d3 = leftSegmentEnd.p1.GetDistanceTo(interPt3);
                            if (d1 < d3)
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment1.WallSide, rightSegment1.p1, rightSegment1.p2);
                                rightSegment1.WallSide.Segments.Insert(rightSegment1.WallSide.Segments.IndexOf(rightSegment1), newRightSegment);
                                WallSegment prevSeg = rightSegment1.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt0);
                                SetNextPrev(leftSegmentEnd, rightSegment1, interPt1);
                            }
                            else
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment3.WallSide, rightSegment3.p1, rightSegment3.p2);
                                rightSegment3.WallSide.Segments.Insert(rightSegment3.WallSide.Segments.IndexOf(rightSegment3), newRightSegment);
                                WallSegment prevSeg = rightSegment3.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt2);
                                SetNextPrev(leftSegmentEnd, rightSegment3, interPt3);
                            }

                            return true;
                        }
                        else if (rightSegment0 != null && rightSegment1 != null && rightSegment2 == null && rightSegment3 == null)
                        {
                            left.WallSides[3].Segments.Clear();

                            // If both land on the same right segment it is split so each left
                            // segment gets its own piece; if they land on different segments those
                            // two are joined directly and no segment is added.
                            if (ReferenceEquals(rightSegment0, rightSegment1))
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment0.WallSide, rightSegment0.p1, rightSegment0.p2);
                                rightSegment0.WallSide.Segments.Insert(rightSegment0.WallSide.Segments.IndexOf(rightSegment0), newRightSegment);
                                WallSegment prevSeg = rightSegment0.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt0);
                                SetNextPrev(leftSegmentEnd, rightSegment0, interPt1);
                            }
                            else
                            {
                                SetNextPrev(rightSegment0, leftSegmentBeginning, interPt0);
                                SetNextPrev(leftSegmentEnd, rightSegment1, interPt1);
                            }

                            return true;
                        }
                        else if (rightSegment2 != null && rightSegment3 != null && rightSegment0 == null && rightSegment1 == null)
                        {
                            left.WallSides[3].Segments.Clear();

                            // Same segment for both left sides: split it; different segments are
                            // joined as they are.
                            if (ReferenceEquals(rightSegment2, rightSegment3))
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment2.WallSide, rightSegment2.p1, rightSegment2.p2);
                                rightSegment2.WallSide.Segments.Insert(rightSegment2.WallSide.Segments.IndexOf(rightSegment2), newRightSegment);
                                WallSegment prevSeg = rightSegment2.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt2);
                                SetNextPrev(leftSegmentEnd, rightSegment2, interPt3);
                            }
                            else
                            {
                                SetNextPrev(rightSegment2, leftSegmentBeginning, interPt2);
                                SetNextPrev(leftSegmentEnd, rightSegment3, interPt3);
                            }

                            return true;
                        }
                        else if (rightSegment0 != null && rightSegment1 == null && rightSegment2 == null && rightSegment3 == null)
                        {
                            left.WallSides[3].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment0.WallSide, rightSegment0.p1, rightSegment0.p2);
                            rightSegment0.WallSide.Segments.Insert(rightSegment0.WallSide.Segments.IndexOf(rightSegment0), newRightSegment);
                            WallSegment prevSeg = rightSegment0.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            // leftSegmentEnd is the segment without a probe hit in this case, so
                            // its crossing with rightSegment0 is computed here.
                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentEnd, rightSegment0);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt0);
                                SetNextPrev(leftSegmentEnd, rightSegment0, lr.IntersectionPoint);
                                return true;
                            }
                        }
                        else if (rightSegment1 != null && rightSegment0 == null && rightSegment2 == null && rightSegment3 == null)
                        {
                            left.WallSides[3].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment1.WallSide, rightSegment1.p1, rightSegment1.p2);
                            rightSegment1.WallSide.Segments.Insert(rightSegment1.WallSide.Segments.IndexOf(rightSegment1), newRightSegment);
                            WallSegment prevSeg = rightSegment1.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentBeginning, rightSegment1);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentBeginning, lr.IntersectionPoint);
                                SetNextPrev(leftSegmentEnd, rightSegment1, interPt1);
                                return true;
                            }
                        }
                        else if (rightSegment2 != null && rightSegment0 == null && rightSegment1 == null && rightSegment3 == null)
                        {
                            left.WallSides[3].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment2.WallSide, rightSegment2.p1, rightSegment2.p2);
                            rightSegment2.WallSide.Segments.Insert(rightSegment2.WallSide.Segments.IndexOf(rightSegment2), newRightSegment);
                            WallSegment prevSeg = rightSegment2.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentEnd, rightSegment2);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentBeginning, interPt2);
                                SetNextPrev(leftSegmentEnd, rightSegment2, lr.IntersectionPoint);
                                return true;
                            }
                        }
                        else if (rightSegment3 != null && rightSegment0 == null && rightSegment1 == null && rightSegment2 == null)
                        {
                            left.WallSides[3].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment3.WallSide, rightSegment3.p1, rightSegment3.p2);
                            rightSegment3.WallSide.Segments.Insert(rightSegment3.WallSide.Segments.IndexOf(rightSegment3), newRightSegment);
                            WallSegment prevSeg = rightSegment3.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentBeginning, rightSegment3);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentBeginning, lr.IntersectionPoint);
                                SetNextPrev(leftSegmentEnd, rightSegment3, interPt3);
                                return true;
                            }
                        }
                    }
                    // Reached when no branch matched or a single-hit line test missed.
                    break;
                // Mirror of Beginning: the flags swap, the even probes use leftSegmentEnd, and
                // left's side 1 is emptied instead of side 3.
                case IntersectionLocation.End:
                    leftSegmentBeginning = GetSegmentAtBeginning(left, 0, false);
                    leftSegmentEnd = GetSegmentAtBeginning(left, 2, true);

                    // Here leftSegmentEnd (side 2) drives the even probes and leftSegmentBeginning
                    // (side 0) the odd ones.
                    rightSegment0 = FindSegmentIntersectWorld(right, 0, leftSegmentEnd, ref interPt0, false);
                    rightSegment1 = FindSegmentIntersectWorld(right, 0, leftSegmentBeginning, ref interPt1, true);
                    rightSegment2 = FindSegmentIntersectWorld(right, 2, leftSegmentEnd, ref interPt2, false);
                    rightSegment3 = FindSegmentIntersectWorld(right, 2, leftSegmentBeginning, ref interPt3, true);

                    if (rightSegment0 != null && rightSegment1 != null && rightSegment2 != null && rightSegment3 != null)
                    {
                        return MakeIntersectionBetweenTwoWalls(left, leftLoc, right, rightLoc);
                    }
                    else
                    {
                        // Both probes from leftSegmentEnd hit; missing odd crossings are extended
                        // from leftSegmentBeginning before anything is changed, and a miss returns
                        // false untouched.
                        if (rightSegment0 != null && rightSegment2 != null)
                        {
                            if (rightSegment1 == null)
                            {
                                Intersection2.LineIntersectionResult lr1 = Intersection2.IntersectionTwoLines(leftSegmentBeginning, rightSegment0);
                                if (!lr1.Hit) return false;
                                interPt1 = lr1.IntersectionPoint;
                            }
                            if (rightSegment3 == null)
                            {
                                Intersection2.LineIntersectionResult lr3 = Intersection2.IntersectionTwoLines(leftSegmentBeginning, rightSegment2);
                                if (!lr3.Hit) return false;
                                interPt3 = lr3.IntersectionPoint;
                            }

                            // Side 1 plays the role side 3 plays at the beginning.
                            left.WallSides[1].Segments.Clear();

                            // Measured from leftSegmentEnd.p1 in this case; the farther side is
                            // split and a tie picks side 0.
                            double d1 = leftSegmentEnd.p1.GetDistanceTo(interPt0);
                            double d2 = leftSegmentEnd.p1.GetDistanceTo(interPt2);
                            if (d2 > d1)
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment2.WallSide, rightSegment2.p1, rightSegment2.p2);
                                rightSegment2.WallSide.Segments.Insert(rightSegment2.WallSide.Segments.IndexOf(rightSegment2), newRightSegment);
                                WallSegment prevSeg = rightSegment2.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt2);
                                SetNextPrev(leftSegmentBeginning, rightSegment2, interPt3);
                            }
                            else
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment0.WallSide, rightSegment0.p1, rightSegment0.p2);
                                rightSegment0.WallSide.Segments.Insert(rightSegment0.WallSide.Segments.IndexOf(rightSegment0), newRightSegment);
                                WallSegment prevSeg = rightSegment0.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt0);
                                SetNextPrev(leftSegmentBeginning, rightSegment0, interPt1);
                            }

                            return true;
                        }
                        else if (rightSegment1 != null && rightSegment3 != null)
                        {
                            left.WallSides[1].Segments.Clear();

                            double d1 = leftSegmentBeginning.p1.GetDistanceTo(interPt1);
                            double d3 = leftSegmentBeginning.p1.GetDistanceTo(interPt3);
                            if (d1 < d3)
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment1.WallSide, rightSegment1.p1, rightSegment1.p2);
                                rightSegment1.WallSide.Segments.Insert(rightSegment1.WallSide.Segments.IndexOf(rightSegment1), newRightSegment);
                                WallSegment prevSeg = rightSegment1.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt0);
                                SetNextPrev(leftSegmentBeginning, rightSegment1, interPt1);
                            }
                            else
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment3.WallSide, rightSegment3.p1, rightSegment3.p2);
                                rightSegment3.WallSide.Segments.Insert(rightSegment3.WallSide.Segments.IndexOf(rightSegment3), newRightSegment);
                                WallSegment prevSeg = rightSegment3.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt2);
                                SetNextPrev(leftSegmentBeginning, rightSegment3, interPt3);
                            }

                            return true;
                        }
                        else if (rightSegment0 != null && rightSegment1 != null && rightSegment2 == null && rightSegment3 == null)
                        {
                            left.WallSides[1].Segments.Clear();

                            if (ReferenceEquals(rightSegment0, rightSegment1))
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment0.WallSide, rightSegment0.p1, rightSegment0.p2);
                                rightSegment0.WallSide.Segments.Insert(rightSegment0.WallSide.Segments.IndexOf(rightSegment0), newRightSegment);
                                WallSegment prevSeg = rightSegment0.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt0);
                                SetNextPrev(leftSegmentBeginning, rightSegment0, interPt1);
                            }
                            else
                            {
                                SetNextPrev(rightSegment0, leftSegmentEnd, interPt0);
                                SetNextPrev(leftSegmentBeginning, rightSegment1, interPt1);
                            }

                            return true;
                        }
                        else if (rightSegment2 != null && rightSegment3 != null && rightSegment0 == null && rightSegment1 == null)
                        {
                            left.WallSides[1].Segments.Clear();

                            if (ReferenceEquals(rightSegment2, rightSegment3))
                            {
                                WallSegment newRightSegment = new WallSegment(rightSegment2.WallSide, rightSegment2.p1, rightSegment2.p2);
                                rightSegment2.WallSide.Segments.Insert(rightSegment2.WallSide.Segments.IndexOf(rightSegment2), newRightSegment);
                                WallSegment prevSeg = rightSegment2.Previous;
                                WallSegmentPrevNext(prevSeg, newRightSegment);

                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt2);
                                SetNextPrev(leftSegmentBeginning, rightSegment2, interPt3);
                            }
                            else
                            {
                                SetNextPrev(rightSegment2, leftSegmentEnd, interPt2);
                                SetNextPrev(leftSegmentBeginning, rightSegment3, interPt3);
                            }

                            return true;
                        }
                        else if (rightSegment0 != null && rightSegment1 == null && rightSegment2 == null && rightSegment3 == null)
                        {
                            left.WallSides[1].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment0.WallSide, rightSegment0.p1, rightSegment0.p2);
                            rightSegment0.WallSide.Segments.Insert(rightSegment0.WallSide.Segments.IndexOf(rightSegment0), newRightSegment);
                            WallSegment prevSeg = rightSegment0.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentBeginning, rightSegment0);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt0);
                                SetNextPrev(leftSegmentBeginning, rightSegment0, lr.IntersectionPoint);
                                return true;
                            }
                        }
                        else if (rightSegment1 != null && rightSegment0 == null && rightSegment2 == null && rightSegment3 == null)
                        {
                            left.WallSides[1].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment1.WallSide, rightSegment1.p1, rightSegment1.p2);
                            rightSegment1.WallSide.Segments.Insert(rightSegment1.WallSide.Segments.IndexOf(rightSegment1), newRightSegment);
                            WallSegment prevSeg = rightSegment1.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentEnd, rightSegment1);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentEnd, lr.IntersectionPoint);
                                SetNextPrev(leftSegmentBeginning, rightSegment1, interPt1);
                                return true;
                            }
                        }
                        else if (rightSegment2 != null && rightSegment0 == null && rightSegment1 == null && rightSegment3 == null)
                        {
                            left.WallSides[1].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment2.WallSide, rightSegment2.p1, rightSegment2.p2);
                            rightSegment2.WallSide.Segments.Insert(rightSegment2.WallSide.Segments.IndexOf(rightSegment2), newRightSegment);
                            WallSegment prevSeg = rightSegment2.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentBeginning, rightSegment2);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentEnd, interPt2);
                                SetNextPrev(leftSegmentBeginning, rightSegment2, lr.IntersectionPoint);
                                return true;
                            }
                        }
                        else if (rightSegment3 != null && rightSegment0 == null && rightSegment1 == null && rightSegment2 == null)
                        {
                            left.WallSides[1].Segments.Clear();

                            WallSegment newRightSegment = new WallSegment(rightSegment3.WallSide, rightSegment3.p1, rightSegment3.p2);
                            rightSegment3.WallSide.Segments.Insert(rightSegment3.WallSide.Segments.IndexOf(rightSegment3), newRightSegment);
                            WallSegment prevSeg = rightSegment3.Previous;
                            WallSegmentPrevNext(prevSeg, newRightSegment);

                            Intersection2.LineIntersectionResult lr = Intersection2.IntersectionTwoLines(leftSegmentEnd, rightSegment3);
                            if (lr.Hit)
                            {
                                SetNextPrev(newRightSegment, leftSegmentEnd, lr.IntersectionPoint);
                                SetNextPrev(leftSegmentBeginning, rightSegment3, interPt3);
                                return true;
                            }
                        }
                    }
                    break;
            }

            // Reached only through the break statements, or for a leftLoc not handled by the
            // switch.
            return false;
        }

        /// <summary>
        /// Cuts two walls where they cross. Each of b's sides 0 and 2 is split where it meets d's
        /// sides and vice versa, and the pieces are cross-linked so each outline turns at the four
        /// corner points. At least one location must be Between.
        /// </summary>
        private static bool MakeIntersectionBetweenTwoWalls(BaseWall b, IntersectionLocation loc0, BaseWall d, IntersectionLocation loc2)
        {
            // Two walls meeting end to end are not handled here.
            if (loc0 != IntersectionLocation.Between && loc2 != IntersectionLocation.Between)
                return false;

            // Only when both walls are DivideRoomWall is the join delegated; a single
            // DivideRoomWall goes through the code below.
            if (b is DivideRoomWall && d is DivideRoomWall)
                return FindSegmentIntersectWall_DivideRoomWall_DivideRoomWall(b, loc0, d, loc2);

            // Fresh Line2 copies of both center lines; any result other than a single Intersection
            // returns false before changes.
            Line2 centerLineA = new Line2(b.CenterLine.p1.x, b.CenterLine.p1.y, b.CenterLine.p2.x, b.CenterLine.p2.y);
            Line2 centerLineB = new Line2(d.CenterLine.p1.x, d.CenterLine.p1.y, d.CenterLine.p2.x, d.CenterLine.p2.y);

            Intersection2.LineIntersectionResult lir = Intersection2.IntersectionTwoLines(centerLineA, centerLineB);
            if (!lir.Hit || lir.Type != Intersection2.LineIntersectionType.Intersection)
                return false;


            // The segment on each side of one wall that the other wall's center line crosses; a
            // null from any of the four stops the method unchanged.
            WallSegment aSeg0 = GetInIntersectWall_Segment(b, 0, centerLineB);
            WallSegment aSeg2 = GetInIntersectWall_Segment(b, 2, centerLineB);

            WallSegment bSeg0 = GetInIntersectWall_Segment(d, 0, centerLineA);
            WallSegment bSeg2 = GetInIntersectWall_Segment(d, 2, centerLineA);

            if (aSeg0 == null || aSeg2 == null || bSeg0 == null || bSeg2 == null)
                return false;


            // List positions are read before anything is inserted; -1 means the segment is not in
            // its side's list and also stops the method.
            int aIdx0 = b.WallSides[0].Segments.IndexOf(aSeg0);
            int aIdx2 = b.WallSides[2].Segments.IndexOf(aSeg2);
            int bIdx0 = d.WallSides[0].Segments.IndexOf(bSeg0);
            int bIdx2 = d.WallSides[2].Segments.IndexOf(bSeg2);

            if (aIdx0 == -1 || aIdx2 == -1 || bIdx0 == -1 || bIdx2 == -1)
                return false;

            // From here the walls are changed. Each hit segment gets a copy, and the predecessor's
            // Next now points to the copy; this needs every hit segment to have a non-null
            // Previous.
            WallSegment newSegA0 = new WallSegment(aSeg0);
            aSeg0.Previous.Next = newSegA0;

            WallSegment newSegA2 = new WallSegment(aSeg2);
            aSeg2.Previous.Next = newSegA2;

            WallSegment newSegB0 = new WallSegment(bSeg0);
            bSeg0.Previous.Next = newSegB0;

            WallSegment newSegB2 = new WallSegment(bSeg2);
            bSeg2.Previous.Next = newSegB2;

            // Inserting at the saved index puts each copy directly before its original, matching
            // the Next links just set.
            b.WallSides[0].Segments.Insert(aIdx0, newSegA0);
            b.WallSides[2].Segments.Insert(aIdx2, newSegA2);

            d.WallSides[0].Segments.Insert(bIdx0, newSegB0);
            d.WallSides[2].Segments.Insert(bIdx2, newSegB2);

            // Crossings in order: b side 0 with d side 0, b side 0 with d side 2, b side 2 with d
            // side 0, b side 2 with d side 2.
            Vector2 isPt0 = null;
            Vector2 isPt1 = null;
            Vector2 isPt2 = null;
            Vector2 isPt3 = null;

            lir = Intersection2.IntersectionTwoLines(aSeg0, bSeg0);
            if (lir.Hit && lir.Type == Intersection2.LineIntersectionType.Intersection)
                isPt0 = lir.IntersectionPoint;

            lir = Intersection2.IntersectionTwoLines(aSeg0, bSeg2);
            if (lir.Hit && lir.Type == Intersection2.LineIntersectionType.Intersection)
                isPt1 = lir.IntersectionPoint;

            lir = Intersection2.IntersectionTwoLines(aSeg2, bSeg0);
            if (lir.Hit && lir.Type == Intersection2.LineIntersectionType.Intersection)
                isPt2 = lir.IntersectionPoint;

            lir = Intersection2.IntersectionTwoLines(aSeg2, bSeg2);
            if (lir.Hit && lir.Type == Intersection2.LineIntersectionType.Intersection)
                isPt3 = lir.IntersectionPoint;

            // A missing corner returns false after the four copies are already inserted.
            if (isPt0 == null || isPt1 == null || isPt2 == null || isPt3 == null)
                return false;


            // Unit vectors pointing back along each of b's side segments, from p2 toward p1.
            Vector2 aSeg0UnitVec = aSeg0.p2.SubtractNormalized(aSeg0.p1).Inverted();
            Vector2 aSeg2UnitVec = aSeg2.p2.SubtractNormalized(aSeg2.p1).Inverted();

            // Probe points 0.1 back from each crossing along b's side. For aSeg0 from (0,0) to
            // (10,0) crossing at (5,0), the vector is (-1,0) and irPt0 is (4.9,0). Which side of
            // bSeg0's line the probe falls on decides which of d's sides b's side meets first.
            Vector2 irPt0 = isPt0.AddedToPoint(0.1, aSeg0UnitVec);
            Vector2 irPt2 = isPt2.AddedToPoint(0.1, aSeg2UnitVec);

            // Probe left of bSeg0: b's leading copy ends at isPt1 and runs into bSeg2. d's side 0
            // copy ends at isPt0 and runs into aSeg0, which now starts there.
            if (irPt0.OnLeftSide(bSeg0.p1, bSeg0.p2))
            {
                newSegA0.p2.CopyValuesFrom(isPt1);
                bSeg2.p1.CopyValuesFrom(isPt1);

                aSeg0.p1.CopyValuesFrom(isPt0);
                newSegB0.p2.CopyValuesFrom(isPt0);

                WallSegmentPrevNext(newSegA0, bSeg2);
                WallSegmentPrevNext(newSegB0, aSeg0);
            }
            else
            {
                // Otherwise the order flips: b's leading copy ends at isPt0 into bSeg0, and d's
                // side 2 copy ends at isPt1 into aSeg0.
                newSegA0.p2.CopyValuesFrom(isPt0);
                bSeg0.p1.CopyValuesFrom(isPt0);

                aSeg0.p1.CopyValuesFrom(isPt1);
                newSegB2.p2.CopyValuesFrom(isPt1);

                WallSegmentPrevNext(newSegA0, bSeg0);
                WallSegmentPrevNext(newSegB2, aSeg0);
            }

            // Same decision for b's side 2, still tested against bSeg0's line, using corners isPt2
            // and isPt3.
            if (irPt2.OnLeftSide(bSeg0.p1, bSeg0.p2))
            {
                newSegA2.p2.CopyValuesFrom(isPt3);
                bSeg2.p1.CopyValuesFrom(isPt3);

                aSeg2.p1.CopyValuesFrom(isPt2);
                newSegB0.p2.CopyValuesFrom(isPt2);

                WallSegmentPrevNext(newSegA2, bSeg2);
                WallSegmentPrevNext(newSegB0, aSeg2);
            }
            else
            {
                // Probe on the other side: side 2's copy ends at isPt2 into bSeg0, and d's side 2
                // copy ends at isPt3 into aSeg2.
                newSegA2.p2.CopyValuesFrom(isPt2);
                bSeg0.p1.CopyValuesFrom(isPt2);

                aSeg2.p1.CopyValuesFrom(isPt3);
                newSegB2.p2.CopyValuesFrom(isPt3);

                WallSegmentPrevNext(newSegA2, bSeg0);
                WallSegmentPrevNext(newSegB2, aSeg2);
            }


            // Edges are rebuilt only after all point moves and links on both walls are done.
            b.BuildEdgesFromSegments(false);
            d.BuildEdgesFromSegments(false);

            return true;
        }

        /// <summary>
        /// Joins the end of one wall to a side of the other when at least one is a DivideRoomWall
        /// and exactly one is met between its ends. The side segment of the crossed wall nearest
        /// the arriving center-line endpoint is split there, and the arriving wall's sides 0 and 2
        /// are linked into the gap.
        /// </summary>
        private static bool ConnectDivideRoomWallEnd(BaseWall b, IntersectionLocation loc0, BaseWall d, IntersectionLocation loc2)
        {
            if (!(b is DivideRoomWall) && !(d is DivideRoomWall))
                return false;
            
            // With the next guard this requires exactly one Between; two ends meeting, or two
            // walls crossing mid-length, return false.
            if (loc0 != IntersectionLocation.Between && loc2 != IntersectionLocation.Between)
                return false;

            if (loc0 == IntersectionLocation.Between && loc2 == IntersectionLocation.Between)
                return false;


            // wallSide holds the list index of newSeg, not a side number; otherSeg is the copy
            // placed before it.
            WallSegment newSeg = null;
            WallSegment otherSeg = null;
            int wallSide = -1;

            // b is crossed and d arrives at it.
            if (loc0 == IntersectionLocation.Between)
            {
                Line2 centerLineA = new Line2(b.CenterLine);
                Line2 centerLineB = new Line2(d.CenterLine);
                // The midpoint of d's center line shows which side of b d lies on: left of b's
                // center line selects side 2, otherwise side 0.
                Vector2 checkPt = centerLineB.p1.MidPoint(centerLineB.p2);

                int wallSideNdx0 = 0;
                switch (loc2)
                {
                    case IntersectionLocation.Beginning:
                        if (checkPt.OnLeftSide(centerLineA.p1, centerLineA.p2))
                            wallSideNdx0 = 2;

                        // Segment of b's chosen side nearest d's start point. When none is found,
                        // the walls stay unchanged, but the method still returns true.
                        newSeg = GetNearestIntersectWall_Segment(b, wallSideNdx0, centerLineB.p1, false);
                        if (newSeg != null)
                        {
                            wallSide = b.WallSides[wallSideNdx0].Segments.IndexOf(newSeg);

                            // Both pieces meet exactly at d's center-line start: newSeg.p1 and
                            // otherSeg.p2 are both set to it.
                            WallSegment prev = newSeg.Previous;
                            otherSeg = new WallSegment(newSeg);
                            newSeg.p1.CopyValuesFrom(centerLineB.p1);
                            otherSeg.p2.CopyValuesFrom(centerLineB.p1);
                            // Resulting chain: prev, otherSeg, d's side 0 from its first segment,
                            // then d's side 2 ending at its last segment, then newSeg; d's side
                            // lists must not be empty.
                            WallSegmentPrevNext(prev, otherSeg);
                            WallSegmentPrevNext(otherSeg, d.WallSides[0].Segments[0]);
                            WallSegmentPrevNext(d.WallSides[2].Segments[d.WallSides[2].Segments.Count - 1], newSeg);

                            // The copy goes in at newSeg's old index so list order matches the
                            // links.
                            b.WallSides[wallSideNdx0].Segments.Insert(wallSide, otherSeg);
                        }
                        break;

                    // At d's end the sides swap: the chain enters d's side 2 at its first segment
                    // and leaves from the last segment of side 0.
                    case IntersectionLocation.End:
                        if (checkPt.OnLeftSide(centerLineA.p1, centerLineA.p2))
                            wallSideNdx0 = 2;

                        // Nearest segment to d's center-line end point, split there as above.
                        newSeg = GetNearestIntersectWall_Segment(b, wallSideNdx0, centerLineB.p2, false);
                        if (newSeg != null)
                        {
                            wallSide = b.WallSides[wallSideNdx0].Segments.IndexOf(newSeg);

                            WallSegment prev = newSeg.Previous;
                            otherSeg = new WallSegment(newSeg);
                            newSeg.p1.CopyValuesFrom(centerLineB.p2);
                            otherSeg.p2.CopyValuesFrom(centerLineB.p2);
                            WallSegmentPrevNext(prev, otherSeg);
                            WallSegmentPrevNext(otherSeg, d.WallSides[2].Segments[0]);
                            WallSegmentPrevNext(d.WallSides[0].Segments[d.WallSides[0].Segments.Count - 1], newSeg);

                            b.WallSides[wallSideNdx0].Segments.Insert(wallSide, otherSeg);
                        }
                        break;
                }
            }

            // Mirror for d being crossed and b arriving; d's side is chosen from b's center-line
            // midpoint.
            if (loc2 == IntersectionLocation.Between)
            {
                Line2 centerLineA = new Line2(b.CenterLine);
                Line2 centerLineB = new Line2(d.CenterLine);
                Vector2 checkPt = centerLineA.p1.MidPoint(centerLineA.p2);

                int wallSideNdx0 = 0;
                switch (loc0)
                {
                    case IntersectionLocation.Beginning:
                        if (checkPt.OnLeftSide(centerLineB.p1, centerLineB.p2))
                            wallSideNdx0 = 2;

                        // Nearest segment of d's chosen side to b's start point; the chain runs
                        // into b's side 0 and back out of b's side 2.
                        newSeg = GetNearestIntersectWall_Segment(d, wallSideNdx0, centerLineA.p1, false);
                        if (newSeg != null)
                        {
                            wallSide = d.WallSides[wallSideNdx0].Segments.IndexOf(newSeg);

                            WallSegment prev = newSeg.Previous;
                            otherSeg = new WallSegment(newSeg);
                            newSeg.p1.CopyValuesFrom(centerLineA.p1);
                            otherSeg.p2.CopyValuesFrom(centerLineA.p1);
                            WallSegmentPrevNext(prev, otherSeg);
                            WallSegmentPrevNext(otherSeg, b.WallSides[0].Segments[0]);
                            WallSegmentPrevNext(b.WallSides[2].Segments[b.WallSides[2].Segments.Count - 1], newSeg);

                            d.WallSides[wallSideNdx0].Segments.Insert(wallSide, otherSeg);
                        }
                        break;

                    case IntersectionLocation.End:
                        if (checkPt.OnLeftSide(centerLineB.p1, centerLineB.p2))
                            wallSideNdx0 = 2;

                        // At b's end the chain enters b's side 2 and leaves from the last segment
                        // of b's side 0.
                        newSeg = GetNearestIntersectWall_Segment(d, wallSideNdx0, centerLineA.p2, false);
                        if (newSeg != null)
                        {
                            wallSide = d.WallSides[wallSideNdx0].Segments.IndexOf(newSeg);

                            WallSegment prev = newSeg.Previous;
                            otherSeg = new WallSegment(newSeg);
                            newSeg.p1.CopyValuesFrom(centerLineA.p2);
                            otherSeg.p2.CopyValuesFrom(centerLineA.p2);
                            WallSegmentPrevNext(prev, otherSeg);
                            WallSegmentPrevNext(otherSeg, b.WallSides[2].Segments[0]);
                            WallSegmentPrevNext(b.WallSides[0].Segments[b.WallSides[0].Segments.Count - 1], newSeg);

                            d.WallSides[wallSideNdx0].Segments.Insert(wallSide, otherSeg);
                        }
                        break;
                }
            }

            // Reached whether or not a segment was found and linked; only the guards above return
            // false.
            return true;
        }
    }
}
