/*
 * Splits, trims, joins and empties the segment lists on the sides of walls seen from above, so
 * that side outlines stop where walls meet, cross or overlap. SplitSegmentsAtLine cuts undivided
 * segments of a list where a given segment crosses them and appends the pieces. The
 * ClearCoveredSides overloads empty side lists whose ends meet a front or rear segment or fall
 * inside another wall's outline. SnapInLineEnds, CloseCorner and JoinSidesAtTJunction move segment
 * ends of two walls onto shared points and pass the pairs to dme. Every method changes the
 * segments and lists held by the walls in place, so later calls see earlier changes.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Elements.Wall
{

    /// <summary>
    /// Walls sides and segments intersections utility.
    /// </summary>
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Returns true when at least one piece was appended to b, and also returns true at once
        /// when a segment parallel to c shares an end with it. The original segment stays in b but
        /// is marked Divided, so this and later passes skip it.
        /// </summary>
        private static bool SplitSegmentsAtLine(WallSegmentList b, WallSegment c)
        {
            bool d = false;
            Vector2 e = new Vector2(c.WallSide.Owner.Direction);
            // The count is read once, so pieces appended to b during the loop are not visited in
            // this pass.
            int f = b.Count;
            for (int g = 0; g < f; g++)
            {
                WallSegment i = b[g];
                // A divided segment has already been replaced by its pieces and is not split
                // again.
                if (!i.Divided)
                {
                    Intersection2.LineIntersectionResult j;
                    Vector2 k = new Vector2(i.WallSide.Owner.Direction);
                    // Directions are compared both ways within dlz, so parallel and antiparallel
                    // walls count alike.
                    if (e.NearEqual(k, dlz) || e.NearEqual(k.Inverted(), dlz))
                    {
                        // When a parallel segment starts where c ends, or ends where c starts, the
                        // method returns true without visiting the remaining segments.
                        if (i.p1.NearEqual(c.p2) || i.p2.NearEqual(c.p1))
                        {
                            return true;
                        }
                    }
                    // Only results that report Hit with type PointOnOne lead to a split; any other
                    // outcome leaves i as it is.
                    j = Intersection2.IntersectionTwoLines(i, c);
                    if (j.Hit && j.Type == Intersection2.LineIntersectionType.PointOnOne)
                    {
                        // When the crossing point coincides with an end of c and the opposite end
                        // of i, the line of c is also tested against one edge of the intersected
                        // outline of i's wall before i is split.
                        if (i.WallSide.Location != WallFaceLocation.Front && i.WallSide.Location != WallFaceLocation.Rear && c.p1.NearEqual(j.IntersectionPoint) && i.p2.NearEqual(j.IntersectionPoint) || c.p2.NearEqual(j.IntersectionPoint) && i.p1.NearEqual(j.IntersectionPoint))
                        {
                            int l = 0;
                            // The edge runs from corner 0 to corner 1, or from corner 2 to corner
                            // 3 when i lies on a Front side.
                            if (i.WallSide.Location == WallFaceLocation.Front)
                            {
                                l = 2;
                            }
                            BaseWall m = i.WallSide.Owner;
                            Intersection2.LineIntersectionResult n = Intersection2.IntersectionTwoLines(c.p1, c.p2, m.TopViewEdgesIntersected[l], m.TopViewEdgesIntersected[l + 1]);
                            if (n.Hit && n.Type == Intersection2.LineIntersectionType.PointOnOne)
                            {
                                // If c also crosses that outline edge, i is left whole and
                                // undivided.
                                continue;
                            }
                        }
                        // Left piece, from i.p1 to the crossing point. It is skipped when the
                        // point is i.p1, since the piece would be empty. For example, i from (0,0)
                        // to (10,0) crossed at (4,0) yields (0,0)-(4,0) here and (4,0)-(10,0)
                        // below.
                        if (!i.p1.NearEqual(j.IntersectionPoint))
                        {
                            WallSegment o = new WallSegment(i);
                            o.p2.CopyValuesFrom(j.IntersectionPoint);
                            // A piece of near-zero length is dropped, and i is then not marked
                            // divided by this branch.
                            if (!Util.NearZero(o.Length))
                            {
                                // If the previous neighbour is no longer in its owner side's list,
                                // the segment returned by dpe for that owner, side index and
                                // endpoints takes its place.
                                WallSegment p = i.Previous;
                                if (p != null)
                                {
                                    BaseWall r = p.WallSide.Owner;
                                    int s = (int)p.WallSide.Location;
                                    if (!r.WallSides[s].Segments.Contains(p))
                                    {
                                        p = dpe(r, s, p.p1, p.p2);
                                    }
                                }
                                // dme is called only when the neighbour ends where the new piece
                                // starts and is not i itself.
                                if (p != null && p != i && p.p2.NearEqual(o.p1))
                                {
                                    dme(p, o);
                                }
                                // A piece that ends at c's start is also passed to dme together
                                // with c.
                                if (o.p2.NearEqual(c.p1))
                                {
                                    dme(o, c);
                                }
                                b.Add(o);
                                i.Divided = true;
                                d = true;
                            }
                        }
                        // Right piece, from the crossing point to i.p2, built the same way with
                        // the next neighbour instead of the previous one.
                        if (!i.p2.NearEqual(j.IntersectionPoint))
                        {
                            WallSegment t = new WallSegment(i);
                            t.p1.CopyValuesFrom(j.IntersectionPoint);
                            if (!Util.NearZero(t.Length))
                            {
                                WallSegment v = i.Next;
                                if (v != null)
                                {
                                    BaseWall w = v.WallSide.Owner;
                                    int x = (int)v.WallSide.Location;
                                    if (!w.WallSides[x].Segments.Contains(v))
                                    {
                                        v = dpe(w, x, v.p1, v.p2);
                                    }
                                }
                                // The next neighbour must start where the new piece ends before
                                // dme is called.
                                if (v != null && v != i && v.p1.NearEqual(t.p2))
                                {
                                    dme(t, v);
                                }
                                // A piece that starts at c's end is passed to dme after c.
                                if (t.p1.NearEqual(c.p2))
                                {
                                    dme(c, t);
                                }
                                b.Add(t);
                                i.Divided = true;
                                d = true;
                            }
                        }
                    }
                }
            }
            return d;
        }

        /// <summary>
        /// For a Front segment d, the Left list is emptied when d.p2 meets p1 of the segment dml
        /// gives for Left with true, and the Right list when d.p1 meets p2 of the segment dml gives
        /// for Right with false. Rear swaps the roles of Left and Right. Any other side index
        /// changes nothing.
        /// </summary>
        private static void ClearCoveredSides(BaseWall b, int c, WallSegment d)
        {
            if (c == (int)WallFaceLocation.Front)
            {
                // Empty lists are skipped, so dml is only called on a side that has segments.
                if (b.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    WallSegment e = dml(b, (int)WallFaceLocation.Left, true);
                    if (e != null && d.p2.NearEqual(e.p1))
                    {
                        b.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                    }
                }
                if (b.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    WallSegment f = dml(b, (int)WallFaceLocation.Right, false);
                    if (f != null && d.p1.NearEqual(f.p2))
                    {
                        b.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                    }
                }
                return;
            }
            // The Rear case mirrors Front, with Right tested first against d.p2.
            if (c == (int)WallFaceLocation.Rear)
            {
                if (b.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    WallSegment g = dml(b, (int)WallFaceLocation.Right, true);
                    if (g != null && d.p2.NearEqual(g.p1))
                    {
                        b.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                    }
                }
                if (b.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    WallSegment i = dml(b, (int)WallFaceLocation.Left, false);
                    if (i != null && d.p1.NearEqual(i.p2))
                    {
                        b.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                    }
                }
                return;
            }
        }

        /// <summary>
        /// Returns true only when the directions are parallel or antiparallel within dlz and none
        /// of four corner pairings match. Each pairing checks whether two corners of b coincide
        /// with two corners of c; for example, b's corners 0 and 3 on c's corners 1 and 2 mean the
        /// walls share an end edge, and the result is false. Walls that are not parallel always
        /// give false.
        /// </summary>
        private static bool AreParallelNotButting(BaseWall b, BaseWall c)
        {
            bool d = false;
            Vector2 e = new Vector2(b.Direction);
            Vector2 f = new Vector2(c.Direction);
            if (e.NearEqual(f, dlz) || e.NearEqual(f.Inverted(), dlz))
            {
                d = true;
                if (b.TopViewEdges[0].NearEqual(c.TopViewEdges[1]) && b.TopViewEdges[3].NearEqual(c.TopViewEdges[2]))
                {
                    d = false;
                }
                if (b.TopViewEdges[0].NearEqual(c.TopViewEdges[3]) && b.TopViewEdges[3].NearEqual(c.TopViewEdges[0]))
                {
                    d = false;
                }
                if (b.TopViewEdges[1].NearEqual(c.TopViewEdges[2]) && b.TopViewEdges[2].NearEqual(c.TopViewEdges[1]))
                {
                    d = false;
                }
                if (b.TopViewEdges[1].NearEqual(c.TopViewEdges[0]) && b.TopViewEdges[2].NearEqual(c.TopViewEdges[3]))
                {
                    d = false;
                }
            }
            return d;
        }

        /// <summary>
        /// Tests b's corners 3, 1, 0 and 2, in that order, against c's end edges 1-2 and 3-0; the
        /// first hit moves the first segment of a side list on each wall and returns. Corners 3 and
        /// 1 move p1, corners 0 and 2 move p2. Corners 3 and 0 act on b's Right side, corners 1 and
        /// 2 on its Left side; edge 1-2 acts on c's Left side, edge 3-0 on its Right side. b's
        /// segment takes c's corner, and c's segment takes b's corner. Empty lists are skipped.
        /// </summary>
        private static void SnapInLineEnds(BaseWall b, BaseWall c)
        {
            // Example: b's corner 3 lies on c's edge 1-2, so b's first Right segment starts at c's
            // corner 1, and c's first Left segment starts at b's corner 3.
            if (b.TopViewEdges[3].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2]))
            {
                if (b.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Right].Segments[0].p1.CopyValuesFrom(c.TopViewEdges[1]);
                }
                if (c.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Left].Segments[0].p1.CopyValuesFrom(b.TopViewEdges[3]);
                }
                return;
            }
            if (b.TopViewEdges[3].OnLineSegment(c.TopViewEdges[3], c.TopViewEdges[0]))
            {
                if (b.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Right].Segments[0].p1.CopyValuesFrom(c.TopViewEdges[3]);
                }
                if (c.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Right].Segments[0].p1.CopyValuesFrom(b.TopViewEdges[3]);
                }
                return;
            }
            if (b.TopViewEdges[1].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2]))
            {
                if (b.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Left].Segments[0].p1.CopyValuesFrom(c.TopViewEdges[1]);
                }
                if (c.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Left].Segments[0].p1.CopyValuesFrom(b.TopViewEdges[1]);
                }
                return;
            }
            if (b.TopViewEdges[1].OnLineSegment(c.TopViewEdges[3], c.TopViewEdges[0]))
            {
                if (b.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Left].Segments[0].p1.CopyValuesFrom(c.TopViewEdges[3]);
                }
                if (c.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Right].Segments[0].p1.CopyValuesFrom(b.TopViewEdges[1]);
                }
                return;
            }
            // From here the p2 ends move: b's segment takes c's corner 2 or 0, depending on which
            // end edge was hit.
            if (b.TopViewEdges[0].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2]))
            {
                if (b.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Right].Segments[0].p2.CopyValuesFrom(c.TopViewEdges[2]);
                }
                if (c.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Left].Segments[0].p2.CopyValuesFrom(b.TopViewEdges[0]);
                }
                return;
            }
            if (b.TopViewEdges[0].OnLineSegment(c.TopViewEdges[3], c.TopViewEdges[0]))
            {
                if (b.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Right].Segments[0].p2.CopyValuesFrom(c.TopViewEdges[0]);
                }
                if (c.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Right].Segments[0].p2.CopyValuesFrom(b.TopViewEdges[0]);
                }
                return;
            }
            if (b.TopViewEdges[2].OnLineSegment(c.TopViewEdges[1], c.TopViewEdges[2]))
            {
                if (b.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Left].Segments[0].p2.CopyValuesFrom(c.TopViewEdges[2]);
                }
                if (c.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Left].Segments[0].p2.CopyValuesFrom(b.TopViewEdges[2]);
                }
                return;
            }
            if (b.TopViewEdges[2].OnLineSegment(c.TopViewEdges[3], c.TopViewEdges[0]))
            {
                if (b.WallSides[(int)WallFaceLocation.Left].Segments.Count > 0)
                {
                    b.WallSides[(int)WallFaceLocation.Left].Segments[0].p2.CopyValuesFrom(c.TopViewEdges[0]);
                }
                if (c.WallSides[(int)WallFaceLocation.Right].Segments.Count > 0)
                {
                    c.WallSides[(int)WallFaceLocation.Right].Segments[0].p2.CopyValuesFrom(b.TopViewEdges[2]);
                }
                return;
            }
        }

        /// <summary>
        /// Steps from the Left index to the Right index in steps of two. For each such side that
        /// has segments, the side is emptied once p1 and p2 of the segment dml gives with true have
        /// each been found inside the intersected outline of some other wall in c.
        /// </summary>
        private static void ClearCoveredSides(BaseWall b, BaseObjectCollList c)
        {
            int d = (int)WallFaceLocation.Left;
            while (d <= (int)WallFaceLocation.Right)
            {
                // This overload is the only one that also guards against a null segment list.
                if (b.WallSides[d].Segments != null && b.WallSides[d].Segments.Count > 0)
                {
                    // The flags are not reset per wall, so the two ends may be covered by two
                    // different walls.
                    bool e = false;
                    bool f = false;
                    WallSegment g = dml(b, d, true);
                    foreach (IBaseObject l in c)
                    {
                        // The cast throws InvalidCastException if the collection holds an object
                        // that is not a BaseWall.
                        BaseWall j = (BaseWall)l;
                        // The casts to object make this a reference comparison, so only b itself
                        // is skipped.
                        if ((object)j != (object)b)
                        {
                            if (j.TopViewEdgesIntersected.IsPointInside(g.p1, true, true))
                            {
                                e = true;
                            }
                            if (j.TopViewEdgesIntersected.IsPointInside(g.p2, true, true))
                            {
                                f = true;
                            }
                            if (e && f)
                            {
                                b.WallSides[d].Segments.Clear();
                                // Leaving the loop right after Clear stops the search for this
                                // side, whose list is now empty.
                                break;
                            }
                        }
                    }
                }
                d += 2;
            }
        }

        /// <summary>
        /// Parallel walls that do not butt only have their ends snapped. In every other case, a
        /// side list indexed 1 or 3 on either wall is emptied when any of its segments has an end
        /// inside the other wall's TopViewEdges outline.
        /// </summary>
        private static void ClearCoveredSides(BaseWall b, BaseWall c)
        {
            if (AreParallelNotButting(b, c))
            {
                SnapInLineEnds(b, c);
            }
            else
            {
                Vector2 d = new Vector2(b.Direction);
                Vector2 e = new Vector2(c.Direction);
                // Side 1 of b is only tested when the walls are not parallel. The other three
                // sides are also tested for parallel walls that butt.
                if (!d.NearEqual(e, dlz) && !d.NearEqual(e.Inverted(), dlz))
                {
                    foreach (WallSegment f in b.WallSides[1].Segments)
                    {
                        // Leaving the loop right after Clear keeps the enumeration from continuing
                        // over a list that has just changed.
                        if (c.TopViewEdges.IsPointInside(f.p1, true, true) || c.TopViewEdges.IsPointInside(f.p2, true, true))
                        {
                            b.WallSides[1].Segments.Clear();
                            break;
                        }
                    }
                }
                foreach (WallSegment g in b.WallSides[3].Segments)
                {
                    if (c.TopViewEdges.IsPointInside(g.p1, true, true) || c.TopViewEdges.IsPointInside(g.p2, true, true))
                    {
                        b.WallSides[3].Segments.Clear();
                        break;
                    }
                }
                foreach (WallSegment i in c.WallSides[1].Segments)
                {
                    if (b.TopViewEdges.IsPointInside(i.p1, true, true) || b.TopViewEdges.IsPointInside(i.p2, true, true))
                    {
                        c.WallSides[1].Segments.Clear();
                        break;
                    }
                }
                foreach (WallSegment j in c.WallSides[3].Segments)
                {
                    if (b.TopViewEdges.IsPointInside(j.p1, true, true) || b.TopViewEdges.IsPointInside(j.p2, true, true))
                    {
                        c.WallSides[3].Segments.Clear();
                        // Return here has the same effect as break, because this is the last
                        // check.
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Returns false as soon as any wall's intersected outline contains the point. An empty
        /// collection gives true. The collection may include the walls being joined.
        /// </summary>
        private static bool IsOutsideAllWalls(Vector2 b, BaseObjectCollList c)
        {
            foreach (IBaseObject g in c)
            {
                BaseWall e = (BaseWall)g;
                if (e.TopViewEdgesIntersected.IsPointInside(b, true, true))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Tries up to eight ways of extending a side segment of b and a side segment of c to the
        /// crossing of their lines, in a fixed order. The first attempt that passes all checks
        /// moves both ends, passes the pair to dme, empties the two sides that the new corner
        /// hides, and returns. When no attempt passes, nothing changes.
        /// </summary>
        private static void CloseCorner(BaseWall b, BaseWall c, BaseObjectCollList d)
        {
            Vector2 w = new Vector2(b.CenterLine.p1);
            Vector2 e = new Vector2(b.CenterLine.p2);
            Vector2 f = new Vector2(c.CenterLine.p1);
            Vector2 g = new Vector2(c.CenterLine.p2);
            // i is true when b's centre line starts closer to the crossing of the two centre lines
            // than it ends; j is the same test for c. Example: b from (0,0) to (10,0) and c from
            // (10,-5) to (10,5) cross at (10,0), giving i false (10 against 0) and j false (5 is
            // not less than 5).
            bool i = false;
            bool j = false;
            Intersection2.LineIntersectionResult l = Intersection2.IntersectionTwoLines(
                new Line2(b.CenterLine.p1.x, b.CenterLine.p1.y, b.CenterLine.p2.x, b.CenterLine.p2.y),
                new Line2(c.CenterLine.p1.x, c.CenterLine.p1.y, c.CenterLine.p2.x, c.CenterLine.p2.y));
            if (w.GetDistanceTo(l.IntersectionPoint) < e.GetDistanceTo(l.IntersectionPoint))
            {
                i = true;
            }
            if (f.GetDistanceTo(l.IntersectionPoint) < g.GetDistanceTo(l.IntersectionPoint))
            {
                j = true;
            }
            // m, n, o and p record whether b's corners 0, 1, 2 and 3 lie inside c's intersected
            // outline. Together with i and j, they choose which attempts may run.
            bool m = false;
            bool n = false;
            bool o = false;
            bool p = false;
            if (c.TopViewEdgesIntersected.IsPointInside(b.TopViewEdges[0], true, true))
            {
                m = true;
            }
            if (c.TopViewEdgesIntersected.IsPointInside(b.TopViewEdges[1], true, true))
            {
                n = true;
            }
            if (c.TopViewEdgesIntersected.IsPointInside(b.TopViewEdges[2], true, true))
            {
                o = true;
            }
            if (c.TopViewEdgesIntersected.IsPointInside(b.TopViewEdges[3], true, true))
            {
                p = true;
            }
            // r and t keep their values between attempts, so the even-numbered attempts reuse the
            // b segment and direction set by the block before them, or by an earlier one if that
            // block was skipped.
            WallSegment r = null;
            WallSegment s = null;
            Vector2 t = null;
            Vector2 v = null;
            if (b.WallSides[0].Segments.Count > 0 && c.WallSides[0].Segments.Count > 0)
            {
                r = dml(b, 0, true);
                s = dml(c, 0, false);
                t = r.p1.SubtractNormalized(r.p2);
                v = s.p2.SubtractNormalized(s.p1);
                // Each attempt requires a proper crossing (type Intersect) that lies outside every
                // wall in d. The crossing, taken with SubtractNormalized from r.p1 and from s.p1,
                // must also match t and v within dlz, which fixes how far each segment may move
                // along its own line.
                if (o && !i && j || p && i && !j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        // Only the end given by the direction test moves. Here r's p1 and s's p2
                        // meet, and s is passed to dme before r.
                        r.p1.CopyValuesFrom(l.IntersectionPoint);
                        s.p2.CopyValuesFrom(l.IntersectionPoint);
                        dme(s, r);
                        b.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        return;
                    }
                }
            }
            // Same pairing for b, now against c's side 2; this runs only if the first attempt
            // assigned r.
            if (r != null && c.WallSides[2].Segments.Count > 0)
            {
                s = dml(c, 2, false);
                v = s.p2.SubtractNormalized(s.p1);
                if (o && !i && !j || p && i && j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        r.p1.CopyValuesFrom(l.IntersectionPoint);
                        s.p2.CopyValuesFrom(l.IntersectionPoint);
                        dme(s, r);
                        b.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        return;
                    }
                }
            }
            if (b.WallSides[2].Segments.Count > 0 && c.WallSides[0].Segments.Count > 0)
            {
                r = dml(b, 2, true);
                s = dml(c, 0, false);
                t = r.p1.SubtractNormalized(r.p2);
                v = s.p2.SubtractNormalized(s.p1);
                if (m && i && j || n && !i && !j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        r.p1.CopyValuesFrom(l.IntersectionPoint);
                        s.p2.CopyValuesFrom(l.IntersectionPoint);
                        dme(s, r);
                        b.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        return;
                    }
                }
            }
            if (r != null && c.WallSides[2].Segments.Count > 0)
            {
                s = dml(c, 2, false);
                v = s.p2.SubtractNormalized(s.p1);
                if (m && i && j == false || n && i == false && j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        r.p1.CopyValuesFrom(l.IntersectionPoint);
                        s.p2.CopyValuesFrom(l.IntersectionPoint);
                        dme(s, r);
                        b.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        return;
                    }
                }
            }
            // The last four attempts repeat the first four with dml's flag flipped, moving r's p2
            // and s's p1 instead, so dme receives r before s.
            if (b.WallSides[0].Segments.Count > 0 && c.WallSides[0].Segments.Count > 0)
            {
                r = dml(b, 0, false);
                s = dml(c, 0, true);
                t = r.p2.SubtractNormalized(r.p1);
                v = s.p1.SubtractNormalized(s.p2);
                if (o && !i && j || p && i && !j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        r.p2.CopyValuesFrom(l.IntersectionPoint);
                        s.p1.CopyValuesFrom(l.IntersectionPoint);
                        dme(r, s);
                        b.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        return;
                    }
                }
            }
            if (r != null && c.WallSides[2].Segments.Count > 0)
            {
                s = dml(c, 2, true);
                v = s.p1.SubtractNormalized(s.p2);
                if (o && !i && !j || p && i && j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        r.p2.CopyValuesFrom(l.IntersectionPoint);
                        s.p1.CopyValuesFrom(l.IntersectionPoint);
                        dme(r, s);
                        b.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        return;
                    }
                }
            }
            if (b.WallSides[2].Segments.Count > 0 && c.WallSides[0].Segments.Count > 0)
            {
                r = dml(b, 2, false);
                s = dml(c, 0, true);
                t = r.p2.SubtractNormalized(r.p1);
                v = s.p1.SubtractNormalized(s.p2);
                if (m && i && j || n && !i && !j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        r.p2.CopyValuesFrom(l.IntersectionPoint);
                        s.p1.CopyValuesFrom(l.IntersectionPoint);
                        dme(r, s);
                        b.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        return;
                    }
                }
            }
            if (r != null && c.WallSides[2].Segments.Count > 0)
            {
                s = dml(c, 2, true);
                v = s.p1.SubtractNormalized(s.p2);
                if (m && i && j == false || n && i == false && j)
                {
                    l = Intersection2.IntersectionTwoLines(r, s);
                    if (l.Hit && l.Type == Intersection2.LineIntersectionType.Intersect && IsOutsideAllWalls(l.IntersectionPoint, d) && l.IntersectionPoint.SubtractNormalized(r.p1).NearEqual(t, dlz) && l.IntersectionPoint.SubtractNormalized(s.p1).NearEqual(v, dlz))
                    {
                        r.p2.CopyValuesFrom(l.IntersectionPoint);
                        s.p1.CopyValuesFrom(l.IntersectionPoint);
                        dme(r, s);
                        b.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        c.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Handles a wall b whose end meets the long face of wall c. f chooses whether the start
        /// ends (true) or the end ends (false) of b's sides d and e are tested. Returns false for
        /// parallel walls or when either side is empty. Otherwise it returns true if at least one
        /// pair of segments was joined.
        /// </summary>
        private static bool JoinSidesAtTJunction(BaseWall b, BaseWall c, int d, int e, bool f)
        {
            bool g = false;
            Vector2 i = new Vector2(b.Direction);
            Vector2 j = new Vector2(c.Direction);
            if (i.NearEqual(j, dlz) || i.NearEqual(j.Inverted(), dlz))
            {
                return false;
            }
            Intersection2.LineIntersectionResult k;
            if (f)
            {
                if (b.WallSides[d].Segments.Count <= 0 || b.WallSides[e].Segments.Count <= 0)
                {
                    return false;
                }
                WallSegment l = dml(b, d, true);
                WallSegment m = dml(b, e, false);
                // The start of b's side-d segment must lie on c's edge 1-2, or at corner 1, and
                // the segment must not simply run along that corner.
                if (l.p1.OnLineSegment(c.TopViewEdgesIntersected[1], c.TopViewEdgesIntersected[2], true, dlz) || l.p1.NearEqual(c.TopViewEdgesIntersected[1], dlz))
                {
                    if (!l.p2.NearEqual(c.TopViewEdgesIntersected[1], dlz) && !l.p1.NearEqual(c.TopViewEdgesIntersected[2], dlz))
                    {
                        WallSegment n = dml(c, 0, false);
                        WallSegment o = dml(c, 2, true);
                        // Each join moves both ends to the crossing and passes the pair to dme.
                        // Once a join succeeds, the side that the T covers on that wall is
                        // emptied.
                        k = Intersection2.IntersectionTwoLines(n.p1, n.p2, l.p1, l.p2);
                        if (k.Hit)
                        {
                            n.p2.CopyValuesFrom(k.IntersectionPoint);
                            l.p1.CopyValuesFrom(k.IntersectionPoint);
                            dme(n, l);
                            c.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                            g = true;
                        }
                        k = Intersection2.IntersectionTwoLines(o.p1, o.p2, m.p1, m.p2);
                        if (k.Hit)
                        {
                            o.p1.CopyValuesFrom(k.IntersectionPoint);
                            m.p2.CopyValuesFrom(k.IntersectionPoint);
                            dme(m, o);
                            // Index e + 1 must be a valid side index of b, which constrains the
                            // values a caller may pass for e.
                            b.WallSides[e + 1].Segments.Clear();
                            g = true;
                        }
                    }
                }
                // This check runs even when the edge 1-2 block above has joined, and then it sees
                // l.p1 already moved.
                if ((l.p1.OnLineSegment(c.TopViewEdgesIntersected[3], c.TopViewEdgesIntersected[0], true, dlz) || l.p1.NearEqual(c.TopViewEdgesIntersected[3], dlz)) && (!l.p1.NearEqual(c.TopViewEdgesIntersected[0], dlz) && !l.p2.NearEqual(c.TopViewEdgesIntersected[3], dlz)))
                {
                    WallSegment p = dml(c, 2, false);
                    WallSegment r = dml(c, 0, true);
                    k = Intersection2.IntersectionTwoLines(p.p1, p.p2, l.p1, l.p2);
                    if (k.Hit)
                    {
                        p.p2.CopyValuesFrom(k.IntersectionPoint);
                        l.p1.CopyValuesFrom(k.IntersectionPoint);
                        dme(p, l);
                        c.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                        g = true;
                    }
                    k = Intersection2.IntersectionTwoLines(r.p1, r.p2, m.p1, m.p2);
                    if (k.Hit)
                    {
                        r.p1.CopyValuesFrom(k.IntersectionPoint);
                        m.p2.CopyValuesFrom(k.IntersectionPoint);
                        dme(m, r);
                        b.WallSides[e + 1].Segments.Clear();
                        g = true;
                    }
                }
            }
            else
            {
                if (b.WallSides[d].Segments.Count <= 0 || b.WallSides[e].Segments.Count <= 0)
                {
                    return false;
                }
                // The false branch mirrors the true branch with the end points, clearing side d +
                // 1 of b, which must also be a valid side index.
                WallSegment s = dml(b, d, false);
                WallSegment t = dml(b, e, true);
                // Here the end of b's side-d segment is tested against c's edge 1-2, or corner 2.
                if (s.p2.OnLineSegment(c.TopViewEdgesIntersected[1], c.TopViewEdgesIntersected[2], true, dlz) || s.p2.NearEqual(c.TopViewEdgesIntersected[2], dlz))
                {
                    if (!s.p2.NearEqual(c.TopViewEdgesIntersected[1], dlz) && !s.p1.NearEqual(c.TopViewEdgesIntersected[2], dlz))
                    {
                        WallSegment v = dml(c, 2, true);
                        WallSegment w = dml(c, 0, false);
                        k = Intersection2.IntersectionTwoLines(v.p1, v.p2, s.p1, s.p2);
                        if (k.Hit)
                        {
                            v.p1.CopyValuesFrom(k.IntersectionPoint);
                            s.p2.CopyValuesFrom(k.IntersectionPoint);
                            dme(s, v);
                            c.WallSides[(int)WallFaceLocation.Left].Segments.Clear();
                            g = true;
                        }
                        k = Intersection2.IntersectionTwoLines(w.p1, w.p2, t.p1, t.p2);
                        if (k.Hit)
                        {
                            w.p2.CopyValuesFrom(k.IntersectionPoint);
                            t.p1.CopyValuesFrom(k.IntersectionPoint);
                            dme(w, t);
                            b.WallSides[d + 1].Segments.Clear();
                            g = true;
                        }
                    }
                }
                // Second edge test, against c's edge 3-0, or corner 0.
                if (s.p2.OnLineSegment(c.TopViewEdgesIntersected[3], c.TopViewEdgesIntersected[0], true, dlz) || s.p2.NearEqual(c.TopViewEdgesIntersected[0], dlz))
                {
                    if (!s.p2.NearEqual(c.TopViewEdgesIntersected[3], dlz) && !s.p1.NearEqual(c.TopViewEdgesIntersected[0], dlz))
                    {
                        WallSegment x = dml(c, 0, true);
                        WallSegment y = dml(c, 2, false);
                        k = Intersection2.IntersectionTwoLines(x.p1, x.p2, s.p1, s.p2);
                        if (k.Hit)
                        {
                            x.p1.CopyValuesFrom(k.IntersectionPoint);
                            s.p2.CopyValuesFrom(k.IntersectionPoint);
                            dme(s, x);
                            c.WallSides[(int)WallFaceLocation.Right].Segments.Clear();
                            g = true;
                        }
                        k = Intersection2.IntersectionTwoLines(y.p1, y.p2, t.p1, t.p2);
                        if (k.Hit)
                        {
                            y.p2.CopyValuesFrom(k.IntersectionPoint);
                            t.p1.CopyValuesFrom(k.IntersectionPoint);
                            dme(y, t);
                            b.WallSides[d + 1].Segments.Clear();
                            g = true;
                        }
                    }
                }
            }
            // g stays false when neither edge test produced a crossing.
            return g;
        }

        /// <summary>
        /// Returns true only when d lies on segment e strictly between its ends and none of b's
        /// four intersected outline corners lies on e.
        /// </summary>
        private static bool LiesInsideSegment(BaseWall b, BaseWall c, Vector2 d, WallSegment e)
        {
            bool f = false;
            if (d.OnLineSegment(e.p1, e.p2) && !d.NearEqual(e.p1) && !d.NearEqual(e.p2))
            {
                f = true;
                // The loop does not stop early; a single corner on e is enough to make the result
                // false.
                for (int g = 0; g < 4; g++)
                {
                    if (b.TopViewEdgesIntersected[g].OnLineSegment(e.p1, e.p2))
                    {
                        f = false;
                    }
                }
            }
            return f;
        }
    }
}
