/*
 * Static helpers of WallIntersector that edit the plan-view outline of walls where they meet. Each
 * wall has four sides made of segments. Sides 0 and 2 run from corner 0 to 1 and from corner 2 to
 * 3. Side 1 closes the end from corner 1 to 2, and side 3 closes the beginning from corner 3 to 0.
 * ConnectWallSegments places one segment after another, and the Previous and Next links record
 * that chain. The methods cut, merge, stretch and relink segments, either splicing two walls'
 * chains together or putting one wall's end back onto its base corners in TopViewEdges. After
 * segments change, BuildEdgesFromSegments rebuilds the outline, and TopViewEdgesIntersected and
 * InnerPoly are copied or patched from it.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo2D;
using Infragistics.Win.Misc;
using System.Collections.Generic;
using Color = Infragistics.Win.Appearance;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyNcStruct;


namespace Torvolio.CaltaRa.Elements.Wall
{
	public sealed partial class WallIntersector
	{
       

     #region Private REAL Methods

        /// <summary>
        /// Tries to splice the segment chains of two walls whose outlines meet, choosing which
        /// sides to join from the strip pair reported by
        /// DetermineIntersectionAndRepositionSegments. Returns true once a join is made and
        /// ForceIntersectionActual has run on wallToBeModified.
        /// </summary>
        private static bool AtemptToFindIntersectionResolvingNonIntersection(BaseWall wall, BaseWall wallToBeModified, Torvolio.CyCore.Collections.BaseObjectCollList bodies)
        {
            // k is the strip of wall and l the strip of wallToBeModified, as the comments below
            // name them; each branch below handles one pair.
            int k;
            int l;

            //Determine if wall overlaps wallToBeModified
            if (!DetermineIntersectionAndRepositionSegments(wall, wallToBeModified, out k, out l, false))
            {
                // The first check runs with the last argument false; on failure it is repeated
                // with true and the method reports false without relinking anything here.
                DetermineIntersectionAndRepositionSegments(wall, wallToBeModified, out k, out l, true);
                return false;
            }

            #region Deterrmine which wall and edges overlap

            //Determine if wall occupies 0 strip and wallToBeModified occupies 0 strip
            if (k == 0)
            {
                if (l == 0)
                {
                    // Example for k 0 and l 0: the first segment of wall side 3 is placed before
                    // the first segment of wallToBeModified side 0, and the last segment of
                    // wallToBeModified side 3 before the first of wall side 0, so the two chains
                    // form one loop.
                    ConnectWallSegments(wall.WallSides[3].Segments[0], wallToBeModified.WallSides[0].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[3].Segments[wallToBeModified.WallSides[3].Segments.Count - 1], wall.WallSides[0].Segments[0]);

                    //Here too we need to do an explicit check
                    ForceIntersectionActual(wallToBeModified, bodies);
                    // Each matched branch ends the same way and returns at once, so at most one
                    // pairing is applied per call.
                    return true;
                }
                if (l == 2)
                {
                    // For l 2 the partner sides of wallToBeModified become side 2 and side 1 in
                    // place of side 0 and side 3.
                    ConnectWallSegments(wall.WallSides[3].Segments[0], wallToBeModified.WallSides[2].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[1].Segments[wallToBeModified.WallSides[1].Segments.Count - 1], wall.WallSides[0].Segments[0]);
                    ForceIntersectionActual(wallToBeModified, bodies);
                    return true;
                }
            }

            //Determine if wall occupies 2 strip and wallToBeModified occupies 0 strip
            if (k == 2)
            {
                if (l == 0)
                {
                    // For k 2, wall side 1 takes the place of side 3 and side 2 that of side 0;
                    // the sides of wallToBeModified follow l as in the k 0 branch.
                    ConnectWallSegments(wall.WallSides[1].Segments[0], wallToBeModified.WallSides[0].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[3].Segments[wallToBeModified.WallSides[3].Segments.Count - 1], wall.WallSides[2].Segments[0]);
                    ForceIntersectionActual(wallToBeModified, bodies);
                    return true;
                }
                if (l == 2)
                {
                    ConnectWallSegments(wall.WallSides[1].Segments[0], wallToBeModified.WallSides[2].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[1].Segments[wallToBeModified.WallSides[1].Segments.Count - 1], wall.WallSides[2].Segments[0]);
                    ForceIntersectionActual(wallToBeModified, bodies);
                    return true;
                }
            }



            //Determine if wall occupies 1 strip and wallToBeModified occupies 1 strip
            if (k == 1)
            {
                if (l == 1)
                {
                    // In the strip 1 and 3 cases the joins start from the last segment of a long
                    // side of wall, side 0 for k 1 and side 2 for k 3, and run into the first
                    // segment of wallToBeModified side l.
                    ConnectWallSegments(wall.WallSides[0].Segments[wall.WallSides[0].Segments.Count - 1], wallToBeModified.WallSides[1].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[0].Segments[wallToBeModified.WallSides[0].Segments.Count - 1], wall.WallSides[1].Segments[0]);
                    ForceIntersectionActual(wallToBeModified, bodies);
                    return true;
                }
                if (l == 3)
                {
                    ConnectWallSegments(wall.WallSides[0].Segments[wall.WallSides[0].Segments.Count - 1], wallToBeModified.WallSides[3].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[2].Segments[wallToBeModified.WallSides[2].Segments.Count - 1], wall.WallSides[1].Segments[0]);
                    ForceIntersectionActual(wallToBeModified, bodies);
                    return true;
                }
            }


            //Determine if wall occupies 3 strip and wallToBeModified occupies 1 strip
            if (k == 3)
            {
                if (l == 1)
                {
                    ConnectWallSegments(wall.WallSides[2].Segments[wall.WallSides[2].Segments.Count - 1], wallToBeModified.WallSides[1].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[0].Segments[wallToBeModified.WallSides[0].Segments.Count - 1], wall.WallSides[3].Segments[0]);
                    ForceIntersectionActual(wallToBeModified, bodies);
                    return true;
                }
                if (l == 3)
                {
                    ConnectWallSegments(wall.WallSides[2].Segments[wall.WallSides[2].Segments.Count - 1], wallToBeModified.WallSides[3].Segments[0]);
                    ConnectWallSegments(wallToBeModified.WallSides[2].Segments[wallToBeModified.WallSides[2].Segments.Count - 1], wall.WallSides[3].Segments[0]);
                    ForceIntersectionActual(wallToBeModified, bodies);
                    return true;
                }
            }
            #endregion

            #region They are actually intersecting but the results arent accurate
            //now we need to check that we dont have an actual intersection. The precision setting might not be high enough to determine it this way.
            else
            {
                // Reached when k is not 3 and no pairing above applied; the segments are
                // intersected directly instead.
                WallSegment firstWallSegment;
                WallSegment secondWallSegment;
                bool ss;
                bool xx;
                // One segment is taken from each wall for this k and l; ss and xx tell which end
                // of each segment is to move to the meeting point.
                GetWallSegmentsAndOderFromStripCombination(wall, wallToBeModified, k, l, out firstWallSegment, out secondWallSegment, out ss, out xx);

                // Only a hit whose type is IntersectionPoint is accepted; any other result falls
                // through to the failure path at the end.
                Intersection2.LineIntersectionResult hh = Intersection2.IntersectionTwoLines(firstWallSegment.p1, firstWallSegment.p2, secondWallSegment.p1, secondWallSegment.p2);

                if (hh.Hit && hh.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.IntersectionPoint)
                {
                    //Now we need to condition the wall segments of both walls to work together
                    if(k== 0 || k == 3)
                    {
                        // The end side of wall is cleared by k: side 3 for k 0 or 3, otherwise
                        // side 1, so the moved segment links straight to the other wall.
                        wall.WallSides[3].Segments.Clear();
                    }
                    else
                    {
                        wall.WallSides[1].Segments.Clear();
                    }

                    if (ss)
                    {
                        // With ss set, the segment's start moves to the point and the other wall's
                        // segment is placed before it; otherwise its end moves and it is placed
                        // before the other.
                        firstWallSegment.p1.CopyValuesFrom(hh.IntersectionPoint);
                        ConnectWallSegments(secondWallSegment, firstWallSegment);
                    }
                    else
                    {
                        firstWallSegment.p2.CopyValuesFrom(hh.IntersectionPoint);
                        ConnectWallSegments(firstWallSegment, secondWallSegment);
                    }


                    if (l == 0 || l == 3)
                    {
                        // The same rule is applied to wallToBeModified, choosing its end side by l
                        // and its moved end by xx.
                        wallToBeModified.WallSides[3].Segments.Clear();
                    }
                    else
                    {
                        wallToBeModified.WallSides[1].Segments.Clear();
                    }


                    if(xx)
                    {
                        secondWallSegment.p1.CopyValuesFrom(hh.IntersectionPoint);
                        ConnectWallSegments(firstWallSegment, secondWallSegment);
                    }
                    else
                    {
                        secondWallSegment.p2.CopyValuesFrom(hh.IntersectionPoint);
                        ConnectWallSegments(secondWallSegment, firstWallSegment);
                    }

                    // Edges of both walls are rebuilt from the edited segments before the forced
                    // intersection reads them.
                    wall.BuildEdgesFromSegments(false);
                    wallToBeModified.BuildEdgesFromSegments(false);

                    ForceIntersectionActual(wallToBeModified, bodies);

                    return true;                  
                }
                #endregion
            }

            

            // Failure path: repeats the check with the last argument true, then reports false.
            DetermineIntersectionAndRepositionSegments(wall, wallToBeModified, out k, out l, true);
            return false;
        }
        /// <summary>
        /// Rebuilds the edges of wall, then builds InnerPoly from the four intersected corners plus
        /// those end-side points that differ from the corners. Example: corners c0 to c3 and a side
        /// 3 segment from q1 to q2, near neither c3 nor c0, give c0, c1, c2, c3, q1, q2 when side 1
        /// adds nothing.
        /// </summary>
        private static void BuildInnerPolylineThinRep(BaseWall wall, bool rectangluar, BaseObjectCollList bodies)
        {
            wall.BuildEdgesFromSegments(rectangluar);
            wall.InnerPoly.Points.Clear();

            wall.InnerPoly.CopyValuesFrom(wall.TopViewEdgesIntersected);

            if (wall.WallSides[1].Segments.Count > 0)
            {
                // Both points of end side 1 are inserted at index 2, between corners 1 and 2. p1
                // is inserted last, so it ends up ahead of p2 in the polygon.
                var t3 = GetWallSegment(wall, 1, true);
                if (!t3.p2.NearEqual(wall.TopViewEdgesIntersected[2])) wall.InnerPoly.Points.Insert(2, new Torvolio.CyMath.Vector2(t3.p2));
                if (!t3.p1.NearEqual(wall.TopViewEdgesIntersected[1])) wall.InnerPoly.Points.Insert(2, new Torvolio.CyMath.Vector2(t3.p1));
            }
            if (wall.WallSides[3].Segments.Count > 0)
            {
                // Side 3 points are appended after corner 3, so the polygon returns to corner 0
                // through them; the NearEqual tests skip points that would repeat a corner.
                var t4 = GetWallSegment(wall, 3, true);
                if (!t4.p1.NearEqual(wall.TopViewEdgesIntersected[3])) wall.InnerPoly.Points.Add(new Torvolio.CyMath.Vector2(t4.p1));
                if (!t4.p2.NearEqual(wall.TopViewEdgesIntersected[0])) wall.InnerPoly.Points.Add(new Torvolio.CyMath.Vector2(t4.p2));
            }

            // Every wall recorded as intersecting this one is looked up by its GUID and gets the
            // same rebuild; a GUID that resolves to no BaseWall is skipped.
            foreach(IntersectionWall ww in wall.intersectedWalls)
            {
                var wwall = wall.Document.FindBaseObjectByGuid(ww.WallGuid) as BaseWall;
                if(wwall != null)
                {
                    wwall.BuildEdgesFromSegments(rectangluar);
                    wwall.InnerPoly.Points.Clear();

                    wwall.InnerPoly.CopyValuesFrom(wwall.TopViewEdgesIntersected);

                    if (wwall.WallSides[1].Segments.Count > 0)
                    {
                        var t3 = GetWallSegment(wwall, 1, true);
                        if (!t3.p2.NearEqual(wwall.TopViewEdgesIntersected[2])) wwall.InnerPoly.Points.Insert(2, new Torvolio.CyMath.Vector2(t3.p2));
                        if (!t3.p1.NearEqual(wwall.TopViewEdgesIntersected[1])) wwall.InnerPoly.Points.Insert(2, new Torvolio.CyMath.Vector2(t3.p1));
                    }
                    if (wwall.WallSides[3].Segments.Count > 0)
                    {
                        var t4 = GetWallSegment(wwall, 3, true);
                        if (!t4.p1.NearEqual(wwall.TopViewEdgesIntersected[3])) wwall.InnerPoly.Points.Add(new Torvolio.CyMath.Vector2(t4.p1));
                        if (!t4.p2.NearEqual(wwall.TopViewEdgesIntersected[0])) wwall.InnerPoly.Points.Add(new Torvolio.CyMath.Vector2(t4.p2));
                    }


                }
            }

           
        }
        /// <summary>
        /// True only if at least one of the four base corners of wall lies inside the intersected
        /// outline of wallToBeModified; two walls that cross with no corner inside give false.
        /// </summary>
        private static bool WallsAreOverlapping(BaseWall wall, BaseWall wallToBeModified)
        {
            if (wallToBeModified.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[0]) || wallToBeModified.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[1]) || wallToBeModified.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[2]) || wallToBeModified.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[3]))
                return true;

            return false;
        }
        /// <summary>
        /// For each side of wall, finds the first segment with an end touching an endpoint of any
        /// wallToBeModified segment. It then snaps that end to the wall's corner or merges the
        /// segment with its neighbour, and refills the side.
        /// </summary>
        private static void CutWallSegments(BaseWall wall, BaseWall wallToBeModified, IntersectionLocation location)
        {
            // Pool of segments from all four sides of wallToBeModified, used only for endpoint
            // matching.
            WallSegmentList segments = new WallSegmentList();

            for (int j = 0; j < 4; j++)
                segments.AddRange(wallToBeModified.WallSides[j].Segments.Copy());

            WallSegmentList t = new WallSegmentList();

            #region cut the middle strip segment
            for (int j = 0; j < 4; j++)
            {
                // t is reused for each side and starts as that side's current segments; merged
                // segments are added to it.
                t.Clear();
                foreach (WallSegment h in wall.WallSides[j].Segments)
                {
                    t.Add(h);
                }

                if (t.Count == 0)
                    continue;

                bool exitedAtRegularPossition = false;
                for (int i = 0; i < wall.WallSides[j].Segments.Count; i++)
                {
                    // Only one match is acted on per side; this flag ends the outer loop after the
                    // inner break.
                    if (exitedAtRegularPossition) break;

                    var test = wall.WallSides[j].Segments[i];
                    foreach (WallSegment zz in segments)
                    {
                        if (test.p2.NearEqual(zz.p1) || test.p2.NearEqual(zz.p2))
                        {
                            // If test is the side's last segment there is no neighbour to merge
                            // with, so its end moves to the next corner; for side 3 the index
                            // wraps to corner 0.
                            if (i == wall.WallSides[j].Segments.Count - 1)
                            {
                                var index = j + 1;
                                if (index >= 4) index = 0;
                                test.p2.CopyValuesFrom(wall.TopViewEdges[index]);
                                exitedAtRegularPossition = true;
                                break;
                            }

                            var g = wall.WallSides[j].Segments[i + 1];
                            // The merged segment runs from test.p1 to g.p2 and covers both.
                            // Example: test from (0,0) to (2,0) and g from (3,0) to (5,0) give a
                            // segment from (0,0) to (5,0).
                            WallSegment newSegment1 = new WallSegment(test);
                            newSegment1.p2.CopyValuesFrom(g.p2);
                            t.Add(newSegment1);

                            // Both originals stay in t, flagged Divided, next to the merged
                            // segment when t goes to OrganizeWallSegmentList.
                            test.Divided = true;
                            g.Divided = true;

                            // The merged segment takes over test's predecessor and g's successor
                            // in the chain.
                            ConnectWallSegments(test.Previous, newSegment1);
                            ConnectWallSegments(newSegment1, g.Next);
                            
                            exitedAtRegularPossition = true;
                            break;

                        }
                        // Mirror case at the start: the first segment of the side snaps its start
                        // to corner j; any other segment merges with the segment before it.
                        if (test.p1.NearEqual(zz.p1) || test.p1.NearEqual(zz.p2))
                        {
                            if (i == 0)
                            {
                                test.p1.CopyValuesFrom(wall.TopViewEdges[j]);
                                exitedAtRegularPossition = true;
                                break;
                            }

                            var g = wall.WallSides[j].Segments[i - 1];

                            WallSegment newSegment = new WallSegment(test);
                            newSegment.p1.CopyValuesFrom(g.p1);
                            t.Add(newSegment);

                            test.Divided = true;
                            g.Divided = true;

                            ConnectWallSegments(g.Previous, newSegment);
                            ConnectWallSegments(newSegment, test.Next);
                            
      
                            exitedAtRegularPossition = true;
                            break;
                        }
                    }
                }

                // The side list is refilled from t after ordering, and segments whose length is
                // near zero are dropped.
                OrganizeWallSegmentList(t);
                wall.WallSides[j].Segments.Clear();

                foreach (WallSegment h in t)
                {
                    if (!Torvolio.CyMath.Util.NearZero(h.Length))
                        wall.WallSides[j].Segments.Add(h);
                }

            }
            #endregion

            // Edges are rebuilt with false once all four sides have been processed.
            wall.BuildEdgesFromSegments(false);

        }
        /// <summary>
        /// Resets wall to its base outline. TopViewEdgesIntersected and InnerPoly take the base
        /// corners, and each side keeps a single segment from corner i to corner i+1, with side 3
        /// running from corner 3 to corner 0.
        /// </summary>
        private static void BuildInnerThickRep(BaseWall wall)
        {

            wall.TopViewEdgesIntersected.CopyValuesFrom(wall.TopViewEdges);
            wall.InnerPoly.CopyValuesFrom(wall.TopViewEdges);

            WallSegment p1 = null;
            WallSegment p2 = null;

            for (int i = 0; i < 4; i++)
            {

                var index = i + 1;
                if (index >= 4) index = 0;

                // An empty side gets a new segment; otherwise the side's first segment is reused,
                // stretched to the corners and kept as the only one.
                if(wall.WallSides[i].Segments.Count == 0)
                {
                    WallSegment r1 = new WallSegment(wall.WallSides[i], wall.TopViewEdges[i], wall.TopViewEdges[index]);
                    wall.WallSides[i].Segments.Add(r1);
                }
                else
                {
                    p1 = GetWallSegment(wall, i, true);
                    p2 = GetWallSegment(wall, i, false);

                    p1.p1.CopyValuesFrom(wall.TopViewEdges[i]);
                    p1.p2.CopyValuesFrom(wall.TopViewEdges[index]);

                    wall.WallSides[i].Segments.Clear();
                    wall.WallSides[i].Segments.Add(p1);
                }

                // Links the sides into a ring, 0 into 1, 1 into 2, 2 into 3 and 3 back into 0;
                // this relinking runs on each pass of the loop.
                p1 = GetWallSegment(wall, 0, false);
                p2 = GetWallSegment(wall, 1, true);
                ConnectWallSegments(p1, p2);

                p1 = GetWallSegment(wall, 1, false);
                p2 = GetWallSegment(wall, 2, true);
                ConnectWallSegments(p1, p2);

                p1 = GetWallSegment(wall, 2, false);
                p2 = GetWallSegment(wall, 3, true);
                ConnectWallSegments(p1, p2);

                p1 = GetWallSegment(wall, 3, false);
                p2 = GetWallSegment(wall, 0, true);
                ConnectWallSegments(p1, p2);
            }

            return;
        }
        /// <summary>
        /// Closes a gap on the long sides 0 and 2 of wall where an end of wallToBeModified meets
        /// it, by merging the two segments on either side of that spot. At most one merge is made
        /// per call, and Between does nothing.
        /// </summary>
        private static void IntersectSegmentsBeginning(BaseWall wall, BaseWall wallToBeModified, IntersectionLocation location)
        {
            if (location == IntersectionLocation.Between)
                return;

            //Wall Is Actually Wall
            if (location == IntersectionLocation.Beginning)
            {
                // For Beginning, the reference ends are the start of wallToBeModified side 0 and
                // the end of its side 2.
                WallSegment firstWallSegment = GetWallSegment(wallToBeModified, 0, true);
                WallSegment lastWallSegment = GetWallSegment(wallToBeModified, 2, false);

                for (int i = 0; i < 4; i += 2)
                {
                    for (int j = 0; j < wall.WallSides[i].Segments.Count; j++)
                    {
                        WallSegment start = wall.WallSides[i].Segments[j];

                        // First pass: a segment that ends where firstWallSegment starts absorbs
                        // the segment after it; the index test ensures a next segment exists.
                        if (start.p2.NearEqual(firstWallSegment.p1) && j < wall.WallSides[i].Segments.Count - 1)
                        {
                            WallSegment giveItAwaY = wall.WallSides[i].Segments[j + 1];
                            WallSegment end = giveItAwaY.Next;

                            // start now ends where giveItAwaY ended and takes over its successor
                            // before giveItAwaY is removed.
                            start.p2.CopyValuesFrom(giveItAwaY.p2);
                            ConnectWallSegments(start, end);

                            wall.WallSides[i].Segments.Remove(giveItAwaY);
                            return;
                        }
                        // Or a segment that starts where lastWallSegment ends absorbs the segment
                        // before it; j above 0 ensures there is one.
                        if (start.p1.NearEqual(lastWallSegment.p2) && j > 0)
                        {
                            WallSegment toBeReplaced = wall.WallSides[i].Segments[j - 1];
                            WallSegment other = toBeReplaced.Previous;

                            start.p1.CopyValuesFrom(toBeReplaced.p1);
                            ConnectWallSegments(other, start);

                            wall.WallSides[i].Segments.Remove(toBeReplaced);
                            return;
                        }
                    }
                }

                // Second pass, reached when no endpoint matched: the gap between neighbouring
                // segments is taken as a line, and if either reference segment crosses it the pair
                // is merged the same way.
                for (int i = 0; i < 4; i += 2)
                {
                    if (wall.WallSides[i].Segments.Count > 1)
                    {
                        for (int j = 0; j < wall.WallSides[i].Segments.Count - 1; j++)
                        {
                            var first = wall.WallSides[i].Segments[j];
                            var second = wall.WallSides[i].Segments[j + 1];

                            // Line from the end of one segment to the start of the next, covering
                            // the open span between them.
                            Line2 lineSegment = new Line2(first.p2, second.p1);

                            Intersection2.LineIntersectionResult result = Intersection2.IntersectionTwoLines(firstWallSegment, lineSegment);
                            if (result.Hit && result.Type == Intersection2.LineIntersectionType.SegmentIntersection)
                            {
                                WallSegment end = second.Next;

                                first.p2.CopyValuesFrom(second.p2);
                                ConnectWallSegments(first, end);

                                wall.WallSides[i].Segments.Remove(second);
                                return;
                            }

                            result = Intersection2.IntersectionTwoLines(lastWallSegment, lineSegment);
                            if (result.Hit && result.Type == Intersection2.LineIntersectionType.SegmentIntersection)
                            {
                                WallSegment end = second.Next;

                                first.p2.CopyValuesFrom(second.p2);
                                ConnectWallSegments(first, end);

                                wall.WallSides[i].Segments.Remove(second);
                                return;
                            }
                        }
                    }
                }
            }

            //Wall Is Actually Wall To Be Modified
            if (location == IntersectionLocation.End)
            {
                // End mirrors Beginning with the reference sides swapped: the start of side 2 and
                // the end of side 0.
                WallSegment firstWallSegment = GetWallSegment(wallToBeModified, 2, true);
                WallSegment lastWallSegment = GetWallSegment(wallToBeModified, 0, false);

                for (int i = 0; i < 4; i += 2)
                {
                    for (int j = 0; j < wall.WallSides[i].Segments.Count; j++)
                    {
                        WallSegment start = wall.WallSides[i].Segments[j];

                        if (start.p2.NearEqual(firstWallSegment.p1) && j < wall.WallSides[i].Segments.Count - 1)
                        {
                            WallSegment giveItAwaY = wall.WallSides[i].Segments[j + 1];
                            WallSegment end = giveItAwaY.Next;

                            start.p2.CopyValuesFrom(giveItAwaY.p2);
                            ConnectWallSegments(start, end);

                            wall.WallSides[i].Segments.Remove(giveItAwaY);
                            return;
                        }
                        if (start.p1.NearEqual(lastWallSegment.p2) && j > 0)
                        {
                            WallSegment toBeReplaced = wall.WallSides[i].Segments[j - 1];
                            WallSegment other = toBeReplaced.Previous;

                            start.p1.CopyValuesFrom(toBeReplaced.p1);
                            ConnectWallSegments(other, start);

                            wall.WallSides[i].Segments.Remove(toBeReplaced);
                            return;
                        }
                    }
                }

                for (int i = 0; i < 4; i += 2)
                {
                    if (wall.WallSides[i].Segments.Count > 1)
                    {
                        for (int j = 0; j < wall.WallSides[i].Segments.Count - 1; j++)
                        {
                            var first = wall.WallSides[i].Segments[j];
                            var second = wall.WallSides[i].Segments[j + 1];

                            Line2 lineSegment = new Line2(first.p2, second.p1);

                            Intersection2.LineIntersectionResult result = Intersection2.IntersectionTwoLines(firstWallSegment, lineSegment);
                            if (result.Hit && result.Type == Intersection2.LineIntersectionType.SegmentIntersection)
                            {
                                WallSegment end = second.Next;

                                first.p2.CopyValuesFrom(second.p2);
                                ConnectWallSegments(first, end);

                                wall.WallSides[i].Segments.Remove(second);
                                return;
                            }

                            result = Intersection2.IntersectionTwoLines(lastWallSegment, lineSegment);
                            if (result.Hit && result.Type == Intersection2.LineIntersectionType.SegmentIntersection)
                            {
                                WallSegment end = second.Next;

                                first.p2.CopyValuesFrom(second.p2);
                                ConnectWallSegments(first, end);

                                wall.WallSides[i].Segments.Remove(second);
                                return;
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Finds on sides 0 and 2 of wall the segments linked to the end segments of
        /// wallToBeModified and folds the first into the last. When either cannot be found, the
        /// segments are left alone and the intersection records may be rewritten instead.
        /// </summary>
        private static void IntersectSegmentsFrontRemove(BaseWall wall, BaseWall wallToBeModified, IntersectionLocation location, bool forceParallelizationSkip)
        {

            if (location == IntersectionLocation.Between)
                return;

            WallSegment first = null;
            WallSegment last = null;

            if (location == IntersectionLocation.Beginning)
            {
                // For Beginning, previous is the last segment of side 2 and next is the first
                // segment of side 0 of wallToBeModified; a null from either ends the method.
                WallSegment previous = GetWallSegment(wallToBeModified, 2, false);
                WallSegment next = GetWallSegment(wallToBeModified, 0, true);


                if (previous == null || next == null)
                    return;

                for (int i = 0; i < 4; i += 2)
                {
                    foreach (WallSegment zz in wall.WallSides[i].Segments)
                    {
                        // first is matched by its link to previous, or by touching previous.p2
                        // while previous points at it; last is matched the same way against next.
                        if (ReferenceEquals(zz.Next, next))
                            last = zz;

                        if (ReferenceEquals(zz.Previous, previous))
                            first = zz;

                        if (zz.p1.NearEqual(previous.p2) && ReferenceEquals(previous.Next, zz))
                            first = zz;

                        if (zz.p2.NearEqual(next.p1) && ReferenceEquals(zz.Next, next))
                            last = zz;

                        // The search stops as soon as both are known.
                        if (first != null && last != null)
                            break;

                    }
                    if (first != null && last != null)
                        break;
                }
            }

            if (location == IntersectionLocation.End)
            {
                // End swaps the roles: previous comes from side 0 and next from side 2.
                WallSegment previous = GetWallSegment(wallToBeModified, 0, false);

                WallSegment next = GetWallSegment(wallToBeModified, 2, true);

                if (previous == null | next == null)
                    return;

                for (int i = 0; i < 4; i += 2)
                {
                    foreach (WallSegment zz in wall.WallSides[i].Segments)
                    {
                        if (ReferenceEquals(zz.Next, next))
                            last = zz;

                        if (ReferenceEquals(zz.Previous, previous))
                            first = zz;

                        if (zz.p1.NearEqual(previous.p2) && ReferenceEquals(previous.Next, zz))
                            first = zz;

                        if (zz.p2.NearEqual(next.p1) && ReferenceEquals(zz.Next, next))
                            last = zz;

                        if (first != null && last != null)
                            break;
                    }
                    if (first != null && last != null)
                        break;
                }
            }

            if (first == null || last == null)
            {
                // The segments stay unchanged here; the intersection records are rewritten only
                // when forceParallelizationSkip is set.
                if (forceParallelizationSkip)
                {
                    #region Parallelization
                    // Each wall drops the first record naming the other wall before new records
                    // are added.
                    foreach (IntersectionWall th in wall.intersectedWalls)
                    {
                        if (th.WallGuid == wallToBeModified.ObjectGuid)
                        {
                            wall.intersectedWalls.Remove(th);
                            break;
                        }
                    }

                    foreach (IntersectionWall uu in wallToBeModified.intersectedWalls)
                    {
                        if (uu.WallGuid == wall.ObjectGuid)
                        {
                            wallToBeModified.intersectedWalls.Remove(uu);
                            break;
                        }
                    }

                    // wallToBeModified records wall at the location that was passed in.
                    if (location == IntersectionLocation.Beginning)
                        wallToBeModified.AddToIntersectedWalls(wall, IntersectionLocation.Beginning);

                    if (location == IntersectionLocation.End)
                        wallToBeModified.AddToIntersectedWalls(wall, IntersectionLocation.End);


                    // The location wall records depends on the face of whichever segment was
                    // found. first on the Right face gives Beginning and on the Left gives End,
                    // while for last the mapping is reversed. If neither was found, wall gets no
                    // new record.
                    if (first != null)
                    {
                        if (first.WallSide.Location == WallFaceLocation.Right)
                            wall.AddToIntersectedWalls(wallToBeModified, IntersectionLocation.Beginning);

                        if (first.WallSide.Location == WallFaceLocation.Left)
                            wall.AddToIntersectedWalls(wallToBeModified, IntersectionLocation.End);

                    }

                    if (last != null)
                    {
                        if (last.WallSide.Location == WallFaceLocation.Right)
                            wall.AddToIntersectedWalls(wallToBeModified, IntersectionLocation.End);

                        if (last.WallSide.Location == WallFaceLocation.Left)
                            wall.AddToIntersectedWalls(wallToBeModified, IntersectionLocation.Beginning);
                    }
                    #endregion
                }
                return;
            }

            // last takes first's end point and successor, then first is removed from its own side,
            // so the two become one segment.
            last.p2.CopyValuesFrom(first.p2);
            ConnectWallSegments(last, first.Next);
            first.WallSide.Segments.Remove(first);
        }
        /// <summary>
        /// Undoes the cut at one end of wall. The outermost long-side segments are stretched back
        /// to the base corners, and the end side is replaced by one segment between them. Between
        /// matches no case, so only the optional edge reset runs.
        /// </summary>
        private static void RestoreWallEnd(BaseWall wall, IntersectionLocation location, bool keepIntersectedEdges)
        {
            WallSegment first = null;
            WallSegment last = null;

            switch (location)
            {
                case IntersectionLocation.Beginning:
                    // When HasWallSegments is false for side 0 or side 2, the whole base geometry
                    // is rebuilt instead.
                    if (!HasWallSegments(wall, 0) || !HasWallSegments(wall, 2))
                    {
                        wall.BuildPrimalGeometry(false);
                        return;
                    }

                    first = GetWallSegment(wall, 0, true);
                    last = GetWallSegment(wall, 2, false);

                    // A sole segment, or one whose end already lies on the base edge from corner 0
                    // to corner 1, is stretched back to corner 0. Otherwise it is removed and the
                    // next segment is stretched.
                    if (wall.WallSides[0].Segments.Count == 1 || first.p2.OnLineSegment(wall.TopViewEdges[0], wall.TopViewEdges[1], false))
                    {
                        first.p1.CopyValuesFrom(wall.TopViewEdges[0]);
                    }
                    else
                    {
                        wall.WallSides[0].Segments.Remove(first);
                        first = GetWallSegment(wall, 0, true);
                        first.p1.CopyValuesFrom(wall.TopViewEdges[0]);
                    }

                    if (wall.WallSides[2].Segments.Count == 1 || last.p1.OnLineSegment(wall.TopViewEdges[2], wall.TopViewEdges[3], false))
                    {
                        last.p2.CopyValuesFrom(wall.TopViewEdges[3]);
                    }
                    else
                    {
                        wall.WallSides[2].Segments.Remove(last);
                        last = GetWallSegment(wall, 2, false);
                        last.p2.CopyValuesFrom(wall.TopViewEdges[3]);
                    }

                    // Side 3 becomes one segment from corner 3 to corner 0, linked between the end
                    // of side 2 and the start of side 0.
                    wall.WallSides[3].Segments.Clear();
                    WallSegment beginningSegment = new WallSegment(wall.WallSides[3], wall.TopViewEdges[3], wall.TopViewEdges[0]);
                    wall.WallSides[3].Segments.Add(beginningSegment);
                    ConnectWallSegments(last, beginningSegment);
                    ConnectWallSegments(beginningSegment, first);
                    break;

                case IntersectionLocation.End:
                    if (!HasWallSegments(wall, 0) || !HasWallSegments(wall, 2))
                    {
                        wall.BuildPrimalGeometry(false);
                        return;
                    }

                    // At End, the last segment of side 0 and the first of side 2 are used and
                    // stretched to corners 1 and 2, and side 1 is rebuilt between them.
                    first = GetWallSegment(wall, 0, false);
                    last = GetWallSegment(wall, 2, true);

                    if (wall.WallSides[0].Segments.Count == 1 || first.p1.OnLineSegment(wall.TopViewEdges[0], wall.TopViewEdges[1], false))
                    {
                        first.p2.CopyValuesFrom(wall.TopViewEdges[1]);
                    }
                    else
                    {
                        wall.WallSides[0].Segments.Remove(first);
                        first = GetWallSegment(wall, 0, false);
                        first.p2.CopyValuesFrom(wall.TopViewEdges[1]);
                    }

                    if (wall.WallSides[2].Segments.Count == 1 || last.p2.OnLineSegment(wall.TopViewEdges[2], wall.TopViewEdges[3], false))
                    {
                        last.p1.CopyValuesFrom(wall.TopViewEdges[2]);
                    }
                    else
                    {
                        wall.WallSides[2].Segments.Remove(last);
                        last = GetWallSegment(wall, 2, true);
                        last.p1.CopyValuesFrom(wall.TopViewEdges[2]);
                    }

                    wall.WallSides[1].Segments.Clear();
                    WallSegment endSegment = new WallSegment(wall.WallSides[1], wall.TopViewEdges[1], wall.TopViewEdges[2]);
                    wall.WallSides[1].Segments.Add(endSegment);
                    ConnectWallSegments(first, endSegment);
                    ConnectWallSegments(endSegment, last);
                    break;
            }

            // With keepIntersectedEdges false, the intersected corners fall back to the base
            // corners.
            if (!keepIntersectedEdges)
                wall.TopViewEdgesIntersected.CopyValuesFrom(wall.TopViewEdges);
        }
        /// <summary>
        /// Frees one end of wall from a neighbour. The end corners of TopViewEdgesIntersected
        /// return to base, the end side gets one base segment, the adjoining long-side segments are
        /// stretched to the corners, and links to segments outside the wall are cut.
        /// </summary>
        private static void ReleaseWallEnd(BaseWall wall, IntersectionLocation location)
        {
            if (location == IntersectionLocation.Between)
                return;

            WallSegment previous = null;
            WallSegment next = null;

            if (location == IntersectionLocation.Beginning)
            {
                wall.TopViewEdgesIntersected[0].CopyValuesFrom(wall.TopViewEdges[0]);
                wall.TopViewEdgesIntersected[3].CopyValuesFrom(wall.TopViewEdges[3]);

                // Beginning rebuilds side 3 from corner 3 to corner 0.
                wall.WallSides[3].Segments.Clear();
                WallSegment endSegment = new WallSegment(wall.WallSides[3], wall.TopViewEdges[3], wall.TopViewEdges[0]);
                wall.WallSides[3].Segments.Add(endSegment);

                // previous is read before stretching; it is the outside segment that links into
                // this side.
                previous = wall.WallSides[0].Segments[0].Previous;
                WallSegment first = wall.WallSides[0].Segments[0];
                WallSegment firstBefore = first;
                first.p1.CopyValuesFrom(wall.TopViewEdges[0]);

                // After the stretch, a segment pointing against its side's direction, or of
                // near-zero length, is dropped when the side has others. Example: corner 0 at
                // (0,0), side direction (1,0) and p2 at (-0.3,0) give direction (-1,0), so that
                // segment is removed.
                Torvolio.CyMath.Vector2 direction = first.p2.SubtractNormalized(first.p1);
                if (wall.WallSides[0].Segments.Count > 1)
                {
                    if (direction.NearEqual(first.WallSide.Direction.Inverted()) || Torvolio.CyMath.Util.NearZero(first.Length))
                    {
                        wall.WallSides[0].Segments.Remove(first);
                        first = wall.WallSides[0].Segments[0];
                        first.p1.CopyValuesFrom(wall.TopViewEdges[0]);
                    }
                }

                // The outside segment loses its Next only if it still points at the current or the
                // original first segment; the side's first segment loses its Previous in either
                // case.
                if (previous != null)
                {
                    if (ReferenceEquals(previous.Next, first) || ReferenceEquals(previous.Next, firstBefore))
                        previous.Next = null;

                    wall.WallSides[0].Segments[0].Previous = null;
                }

                // The end of side 2 gets the same treatment toward corner 3, together with its
                // outside successor.
                WallSegment last = wall.WallSides[2].Segments[wall.WallSides[2].Segments.Count - 1];
                WallSegment lastBefore = last;
                last.p2.CopyValuesFrom(wall.TopViewEdges[3]);
                next = wall.WallSides[2].Segments[wall.WallSides[2].Segments.Count - 1].Next;

                direction = last.p2.SubtractNormalized(last.p1);
                if (wall.WallSides[2].Segments.Count > 1)
                {
                    if (direction.NearEqual(last.WallSide.Direction.Inverted()) || Torvolio.CyMath.Util.NearZero(last.Length))
                    {
                        wall.WallSides[2].Segments.Remove(last);
                        last = wall.WallSides[2].Segments[wall.WallSides[2].Segments.Count - 1];
                        last.p2.CopyValuesFrom(wall.TopViewEdges[3]);
                    }
                }

                if (next != null)
                {
                    if (ReferenceEquals(next.Previous, last) || ReferenceEquals(next.Previous, lastBefore))
                        next.Previous = null;

                    wall.WallSides[2].Segments[wall.WallSides[2].Segments.Count - 1].Next = null;
                }

                // The new side 3 segment is linked between the end of side 2 and the start of side
                // 0.
                WallSegment side = GetWallSegment(wall, 3, true);
                if (side != null)
                {
                    ConnectWallSegments(side, first);
                    ConnectWallSegments(last, side);
                }
                return;
            }

            // End mirrors this: corners 1 and 2 are reset, side 1 is rebuilt, and the end of side
            // 0 and the start of side 2 are stretched and unlinked.
            if (location == IntersectionLocation.End)
            {
                wall.TopViewEdgesIntersected[1].CopyValuesFrom(wall.TopViewEdges[1]);
                wall.TopViewEdgesIntersected[2].CopyValuesFrom(wall.TopViewEdges[2]);

                wall.WallSides[1].Segments.Clear();
                WallSegment endSegment = new WallSegment(wall.WallSides[1], wall.TopViewEdges[1], wall.TopViewEdges[2]);
                wall.WallSides[1].Segments.Add(endSegment);

                WallSegment last = wall.WallSides[0].Segments[wall.WallSides[0].Segments.Count - 1];
                WallSegment lastBefore = last;
                last.p2.CopyValuesFrom(wall.TopViewEdges[1]);
                next = wall.WallSides[0].Segments[wall.WallSides[0].Segments.Count - 1].Next;

                Torvolio.CyMath.Vector2 direction = last.p2.SubtractNormalized(last.p1);
                if (wall.WallSides[0].Segments.Count > 1)
                {
                    if (direction.NearEqual(last.WallSide.Direction.Inverted()) || Torvolio.CyMath.Util.NearZero(last.Length))
                    {
                        wall.WallSides[0].Segments.Remove(last);
                        last = wall.WallSides[0].Segments[wall.WallSides[0].Segments.Count - 1];
                        last.p2.CopyValuesFrom(wall.TopViewEdges[1]);
                    }
                }

                if (next != null)
                {
                    if (ReferenceEquals(next.Previous, last) || ReferenceEquals(next.Previous, lastBefore))
                        next.Previous = null;

                    wall.WallSides[0].Segments[wall.WallSides[0].Segments.Count - 1].Next = null;
                }

                previous = wall.WallSides[2].Segments[0].Previous;
                WallSegment first = wall.WallSides[2].Segments[0];
                WallSegment firstBefore = first;
                first.p1.CopyValuesFrom(wall.TopViewEdges[2]);

                direction = first.p2.SubtractNormalized(first.p1);
                if (wall.WallSides[2].Segments.Count > 1)
                {
                    if (direction.NearEqual(first.WallSide.Direction.Inverted()) || Torvolio.CyMath.Util.NearZero(first.Length))
                    {
                        wall.WallSides[2].Segments.Remove(first);
                        first = wall.WallSides[2].Segments[0];
                        first.p1.CopyValuesFrom(wall.TopViewEdges[2]);
                    }
                }

                if (previous != null)
                {
                    if (ReferenceEquals(previous.Next, first) || ReferenceEquals(previous.Next, firstBefore))
                        previous.Next = null;

                    wall.WallSides[2].Segments[0].Previous = null;
                }

                WallSegment side = GetWallSegment(wall, 1, true);
                if (side != null)
                {
                    ConnectWallSegments(side, first);
                    ConnectWallSegments(last, side);
                }
            }
        }
        /// <summary>
        /// With thick set, each side is cut down to one segment spanning the intersected corners
        /// and the four are linked into a ring; otherwise BuildInnerThickRep rebuilds the wall from
        /// the base corners.
        /// </summary>
        private static void ConnectMiddleSegmentToSegment(BaseWall wall, bool thick)
        {
            if(thick)
            {
                wall.InnerPoly.CopyValuesFrom(wall.TopViewEdgesIntersected);

                for (int i = 0; i < 4; i++)
                {
                    int index1 = i + 1;

                    if (index1 >= 4) index1 = 0;

                    // The first segment of a side is reused and moved to corners i and i+1 of the
                    // intersected outline; an empty side gets a new segment.
                    if (wall.WallSides[i].Segments.Count > 0)
                    {
                        WallSegment zz = wall.WallSides[i].Segments[0];
                        zz.p1.CopyValuesFrom(wall.TopViewEdgesIntersected[i]);
                        zz.p2.CopyValuesFrom(wall.TopViewEdgesIntersected[index1]);
                        wall.WallSides[i].Segments.Clear();
                        wall.WallSides[i].Segments.Add(zz);
                    }
                    else
                    {
                        WallSegment r1 = new WallSegment(wall.WallSides[i], wall.TopViewEdgesIntersected[i], wall.TopViewEdgesIntersected[index1]);
                        wall.WallSides[i].Segments.Add(r1);
                    }

                }

                // Links side i into side i+1, with side 3 wrapping into side 0.
                for (int i = 0; i < 4; i++)
                {
                    int index1 = i + 1;
                    if (index1 >= 4) index1 = 0;

                    WallSegment second = wall.WallSides[i].Segments[0];
                    WallSegment first = wall.WallSides[index1].Segments[0];
                    ConnectWallSegments(second, first);
                }

                return;
            }

            // This path also overwrites TopViewEdgesIntersected with the base corners.
            BuildInnerThickRep(wall);
        }
        #endregion
    }
}
