using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// 평면 벽체 교차로 알고리즘
    /// </summary>
    public sealed class WallLayoutIntersector
    {
        #region Private

        /// <summary>
        /// Private constructor; every member is static, so the class is used only through its
        /// static entry points.
        /// </summary>
        private WallLayoutIntersector()
        {
        }

        /// <summary>
        /// Shared near-equality tolerance of 1e-2, used by the direction tests in
        /// IntersectWallEnds, by the corner tests in the segment sync helpers and by
        /// RemoveUnnecessaryPoints in IntersectAll. AllWallsPerpendicular declares its own tighter
        /// 1e-3, which hides this one inside that method.
        /// </summary>
        private static readonly double tolerance = 1e-2;

        /// <summary>
        /// Adds a wall only if the collection does not already hold it, so these collections behave
        /// as ordered sets. The order of first insertion is kept, which matters because later steps
        /// address walls by position (IndexOf, idx0 and idx1, index 0 for the base wall).
        /// </summary>
        private static void AddWallToAffectedCollection(
            BaseWall w, BaseObjectCollList affected
            )
        {
            if (affected.Contains(w) == false)
                affected.Add(w);
        }

        /// <summary>
        /// Builds the working set for a pass: every BaseWall on the foil except DivideRoomWall
        /// instances, each added once, with all three handled flags cleared.
        /// </summary>
        private static BaseObjectCollList GetAllWalls(
            BFoil foil
            )
        {
            BaseObjectCollList BaseObjectCollList = new BaseObjectCollList();

            foreach (IBaseObject BaseObject in foil.BaseObjectList)
            {
                // Objects that are not walls are skipped by the as-cast returning null.
                BaseWall wall = BaseObject as BaseWall;
                if (wall == null)
                    continue;
                // DivideRoomWall instances never take part in joining; IntersectAll also skips
                // them when it resolves neighbours by guid.
                if (wall is DivideRoomWall)
                    continue;

                // Clearing the flags here makes every end of every wall count as unjoined at the
                // start of any pass that begins with this method.
                wall.intersectionHandled = false;
                wall.intersectionHandledBeginning = false;
                wall.intersectionHandledEnd = false;


                AddWallToAffectedCollection(wall, BaseObjectCollList);
            }

            return BaseObjectCollList;
        }

        /// <summary>
        /// Returns true when every point of b passes a.IsPointOfPoly with its second argument set
        /// to true, so a is tested as containing b. It stops at the first point that fails, and a b
        /// with no points gives true.
        /// </summary>
        private static bool PolyIsInside(Poly2 a, Poly2 b)
        {
            for (int i = 0; i < b.PointCount; i++)
            {
                if (a.IsPointOfPoly(b.Points[i], true) == false)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Scans baseWall's own intersectedWalls records for the entry whose WallGuid equals wall's
        /// ObjectGuid and returns that entry's Location. Callers read the result as the part of
        /// baseWall (Beginning, End or Between) at which wall meets it. If no entry exists, the
        /// result is None, which every end-handling branch below treats as nothing to do.
        /// </summary>
        private static IntersectionLocation GetBoxIntersectionLocation(
            BaseWall baseWall, BaseWall wall
            )
        {
            for (int i = 0; i < baseWall.intersectedWalls.Count; ++i)
                if (((IntersectionWall)baseWall.intersectedWalls[i]).WallGuid == wall.ObjectGuid)
                    return ((IntersectionWall)baseWall.intersectedWalls[i]).Location;

            return IntersectionLocation.None;
        }

        /// <summary>
        /// Classifies the whole wall. The starting value is CompleteOuter, which becomes
        /// PartialOuter when the wall is both outer and a room wall; the Inner tests come last, so
        /// they override either outer value.
        /// </summary>
        private static BuildingWallType GetWallType(BaseWall baseWall)
        {
            BuildingWallType wallType = BuildingWallType.CompleteOuter;
            if (baseWall.IsOuterWall() && baseWall.IsRoomWall())
            {
                wallType = BuildingWallType.PartialOuter;
            }

            // Side 0 and side 2 are the wall's two faces; a face counts as inner if any one of its
            // segments reports IsInside.
            bool hasInnerRightSide = false;
            bool hasInnerLeftSide = false;
            foreach (WallSegment ws in baseWall.WallSides[0].Segments)
                if (ws.IsInside)
                    hasInnerRightSide = true;

            foreach (WallSegment ws in baseWall.WallSides[2].Segments)
                if (ws.IsInside)
                    hasInnerLeftSide = true;

            if (baseWall.IsInnerWall())
                wallType = BuildingWallType.Inner;

            // A wall not flagged inner still counts as Inner when both faces have an inside
            // segment. Example: an outer room wall with inside segments on both faces starts as
            // PartialOuter and ends as Inner.
            if (baseWall.IsInnerWall() == false && (hasInnerRightSide & hasInnerLeftSide))
                wallType = BuildingWallType.Inner;

            return wallType;
        }

        /// <summary>
        /// Per-end variant used when pairing wall ends. It asks IsInnerWall about the given end
        /// only and ignores the face segments, so one wall can be Inner at one end and outer at the
        /// other.
        /// </summary>
        private static BuildingWallType GetWallType(BaseWall baseWall, bool atBeginning)
        {
            BuildingWallType wallType = BuildingWallType.CompleteOuter;
            if (baseWall.IsOuterWall() && baseWall.IsRoomWall())
            {
                wallType = BuildingWallType.PartialOuter;
            }

            if (baseWall.IsInnerWall(atBeginning))
                wallType = BuildingWallType.Inner;

            return wallType;
        }

        /// <summary>
        /// 벽체 타입끼지 비교 (내벽, 완전외벽, 불완전외벽)
        /// </summary>
        private static bool MatchWallType(BuildingWallType type1, BuildingWallType type2)
        {
            // Inner matches only Inner. CompleteOuter and PartialOuter match themselves and each
            // other, so an inner wall end is never joined to an outer one by the pairwise loop in
            // IntersectAtLocation.
            if (type1 == type2)
                return true;

            //완전외벽과 불완전외벽 보수작업시 타입을 맞춰준다
            if ((type1 == BuildingWallType.CompleteOuter && type2 == BuildingWallType.PartialOuter) ||
                (type1 == BuildingWallType.PartialOuter && type2 == BuildingWallType.CompleteOuter)
                )
                return true;

            return false;
        }

        /// <summary>
        /// Intersects the edge of bw1 between box corners i1 and j1 with the edge of bw2 between
        /// corners i2 and j2, using Intersection2.IntersectionTwoLines. When the result reports no
        /// hit, it returns null instead of a point, and every caller tests for null before copying.
        /// </summary>
        private static Vector2 GetLineIntersection(
            BaseWall bw1, int i1, int j1,
            BaseWall bw2, int i2, int j2)
        {
            Intersection2.LineIntersectionResult res = Intersection2.IntersectionTwoLines(
                bw1.TopViewEdgesIntersected[i1],
                bw1.TopViewEdgesIntersected[j1],
                bw2.TopViewEdgesIntersected[i2],
                bw2.TopViewEdgesIntersected[j2]
                );

            if (res.Hit)
                return res.IntersectionPoint;
            else
                return null;
        }

        /// <summary>
        /// Returns the first of w's four box corners that is near either p or n, or -1 if none is.
        /// Only indices 0 to 3 are tried, so TopViewEdgesIntersected must hold at least four
        /// points.
        /// </summary>
        private static int GetTopViewEdgesPointIndex(Vector2 p, Vector2 n, BaseWall w)
        {
            for (int i = 0; i < 4; ++i)
            {
                if (w.TopViewEdgesIntersected[i].NearEqual(p) == true
                    ||
                    w.TopViewEdgesIntersected[i].NearEqual(n) == true)
                    return i;
            }

            return -1;
        }

        /// <summary>
        /// Single-point form of the lookup above: the first of w's four box corners near p, or -1.
        /// </summary>
        private static int GetTopViewEdgesPointIndex(Vector2 p, BaseWall w)
        {
            for (int i = 0; i < 4; ++i)
            {
                if (w.TopViewEdgesIntersected[i].NearEqual(p) == true)
                    return i;
            }

            return -1;
        }

        /// <summary>
        /// 두 벽체가 같은 점을 공유하면 그 점을 w.InnerPoly에 추가함
        /// </summary>
        private static bool InsertSharedInnerPoint(
            BaseWall w, BaseWall w1, BaseWall w2, bool atBeginning)
        {
            // shared stays null until both neighbours are found to agree on one point.
            Vector2 shared = null;
            int index1;
            int index2;

            if (atBeginning == true)
            {
                // At the beginning, w's end corners are 0 and 3; each neighbour is searched for a
                // box corner matching either of them.
                index1 = GetTopViewEdgesPointIndex(w.TopViewEdgesIntersected[0], w.TopViewEdgesIntersected[3], w1);
                index2 = GetTopViewEdgesPointIndex(w.TopViewEdgesIntersected[0], w.TopViewEdgesIntersected[3], w2);
            }
            else
            {
                index1 = GetTopViewEdgesPointIndex(w.TopViewEdgesIntersected[1], w.TopViewEdgesIntersected[2], w1);
                index2 = GetTopViewEdgesPointIndex(w.TopViewEdgesIntersected[1], w.TopViewEdgesIntersected[2], w2);
            }

            // If either neighbour has no box corner at this end of w, there is no shared point and
            // nothing is inserted.
            if (index1 < 0 || index2 < 0)
                return false;

            // The neighbours' outline points, not their box corners, must coincide. This means
            // both outlines were already pulled to one common point at the junction.
            if (w1.InnerPoly.Points[index1].NearEqual(w2.InnerPoly.Points[index2]) == false)
                return false;

            // The point is taken from w1's outline; it matches w2's within NearEqual, as checked
            // above.
            shared = w1.InnerPoly.Points[index1];

            if (atBeginning == true)
            {
                // At the beginning, the point is appended after the last point. In ring order that
                // places it between the last point and point 0, on w's start end, unless one of
                // those two already holds it.
                if (w.InnerPoly.Points[0].NearEqual(shared) == false
                    && w.InnerPoly.Points[w.InnerPoly.PointCount - 1].NearEqual(shared) == false)
                {
                    w.InnerPoly.Points.Add(shared);
                    return true;
                }
            }
            else if (w.InnerPoly.Points[1].NearEqual(shared) == false
                && w.InnerPoly.Points[2].NearEqual(shared) == false)
            {
                // At the end, the point goes in at index 2, between points 1 and 2 on w's end
                // edge, unless either already holds it. Points from index 2 onward shift up by
                // one.
                w.InnerPoly.Points.Insert(2, shared);
                return true;
            }

            // False when nothing was inserted because the point was already on that end edge.
            return false;
        }

        /// <summary>
        /// Handles a three-way junction where w differs in type from two neighbours that agree with
        /// each other. Example: w is Inner while w1 and w2 are both CompleteOuter. In that case the
        /// point where the two neighbours meet is added to w's outline at the given end.
        /// </summary>
        private static void InsertSharedInnerPointIfOtherType(
            BaseWall w, BaseObjectCollList walls, bool atBeginning)
        {
            // Applies only when exactly two other walls meet at this end.
            if (walls.Count != 2)
                return;

            BuildingWallType wallType = GetWallType(w);
            BaseWall w1 = (BaseWall)walls[0];
            BuildingWallType wallType1 = GetWallType(w1);
            BaseWall w2 = (BaseWall)walls[1];
            BuildingWallType wallType2 = GetWallType(w2);

            // Both neighbours must have the same whole-wall type.
            if (wallType1 != wallType2)
                return;

            // If w shares the neighbours' type, it is joined by the regular pairing, so no extra
            // point is added.
            if (wallType == wallType1 || wallType == wallType2)
                return;

            InsertSharedInnerPoint(w, w1, w2, atBeginning);
        }

        /// <summary>
        /// Restores one end of w's outline (the start, corners 0 and 3, or the end, corners 1 and
        /// 2) to its box corners. When the outline has more than four points, the extra points
        /// between those two corners are also trimmed so that end becomes a single edge again.
        /// </summary>
        private static void AdjustSegments(BaseWall w, bool atStart)
        {
            // A non-four-point outline has points inserted at some end, so the box corners'
            // positions in the list must be found first.
            if (w.InnerPoly.PointCount != 4)
            {
                if (atStart == true)
                {
                    // Looks for box corner 3 in the outline; points after it in the list lie
                    // between it and point 0, on the start edge.
                    int indexAtInnerPoly = GetInnerPointsIndex(w, w.TopViewEdgesIntersected[3]);
                    if (indexAtInnerPoly >= 0)
                    {
                        w.InnerPoly.Points[0].CopyValuesFrom(
                            w.TopViewEdgesIntersected[0]
                        );
                        w.InnerPoly.Points[indexAtInnerPoly].CopyValuesFrom(
                            w.TopViewEdgesIntersected[3]
                        );

                        // Removes from the tail until corner 3's point is last. The loop runs
                        // PointCount-1-index times. Example: six points with corner 3 at index 3
                        // drops the two points at indices 5 and 4.
                        if (indexAtInnerPoly < w.InnerPoly.PointCount - 1)
                        {
                            for (int i = w.InnerPoly.PointCount - 1; i > indexAtInnerPoly; --i)
                            {
                                w.InnerPoly.Points.RemoveAt(w.InnerPoly.PointCount - 1);
                            }
                            return;
                        }
                    }

                    else
                    {
                        // If corner 3 was not found, corner 0 is searched instead, and point 3 is
                        // set to box corner 3 before the same tail trimming keeps only points 0 to
                        // 3.
                        indexAtInnerPoly = GetInnerPointsIndex(w, w.TopViewEdgesIntersected[0]);
                        if (indexAtInnerPoly >= 0)
                        {
                            w.InnerPoly.Points[3].CopyValuesFrom(
                                w.TopViewEdgesIntersected[3]
                                );
                            w.InnerPoly.Points[indexAtInnerPoly].CopyValuesFrom(
                                w.TopViewEdgesIntersected[0]
                                );
                            // After corner 0 is restored, index 3 is treated as the last point to
                            // keep, so every point beyond the fourth is dropped.
                            indexAtInnerPoly = 3;
                            if (indexAtInnerPoly < w.InnerPoly.PointCount - 1)
                            {
                                for (int i = w.InnerPoly.PointCount - 1; i > indexAtInnerPoly; --i)
                                {
                                    w.InnerPoly.Points.RemoveAt(w.InnerPoly.PointCount - 1);
                                }
                                return;
                            }
                        }
                    }
                }

                //벽체 끝지점 테스트
                else
                {
                    // For the end, box corner 2 is searched; points between index 2 and its
                    // position sit between corners 1 and 2 on the end edge.
                    int indexAtInnerPoly = GetInnerPointsIndex(w, w.TopViewEdgesIntersected[2]);
                    if (indexAtInnerPoly >= 0)
                    {
                        w.InnerPoly.Points[1].CopyValuesFrom(
                            w.TopViewEdgesIntersected[1]);
                        w.InnerPoly.Points[indexAtInnerPoly].CopyValuesFrom(
                            w.TopViewEdgesIntersected[2]
                            );
                        // Removes index-2 points at index 2, so corner 2's point slides down to
                        // index 2. Example: corner 2 found at index 4 removes two points, and the
                        // old point 4 becomes point 2.
                        if (indexAtInnerPoly > 2)
                        {
                            for (int i = indexAtInnerPoly - 1; i > 1; --i)
                            {
                                w.InnerPoly.Points.RemoveAt(2);
                            }
                            return;
                        }
                    }

                    else
                    {
                        // If corner 2 was not found, corner 1 is searched; point 2 is set to box
                        // corner 2 and the found point to corner 1.
                        indexAtInnerPoly = GetInnerPointsIndex(w, w.TopViewEdgesIntersected[1]);
                        if (indexAtInnerPoly >= 0)
                        {
                            w.InnerPoly.Points[2].CopyValuesFrom(
                                w.TopViewEdgesIntersected[2]
                                );
                            w.InnerPoly.Points[indexAtInnerPoly].CopyValuesFrom(
                                w.TopViewEdgesIntersected[1]
                                );

                            // Removes index-2 points at index 1, so the later points shift down
                            // toward index 1.
                            if (indexAtInnerPoly > 1)
                            {
                                for (int i = indexAtInnerPoly - 1; i > 1; --i)
                                {
                                    w.InnerPoly.Points.RemoveAt(1);
                                }
                            }
                        }
                    }
                }
            }

            else
            {
                // A four-point outline needs no search; its start corners are points 0 and 3 and
                // its end corners points 1 and 2.
                if (atStart == true)
                {
                    w.InnerPoly.Points[0].CopyValuesFrom(w.TopViewEdgesIntersected[0]);
                    w.InnerPoly.Points[3].CopyValuesFrom(w.TopViewEdgesIntersected[3]);
                }

                else
                {
                    w.InnerPoly.Points[1].CopyValuesFrom(w.TopViewEdgesIntersected[1]);
                    w.InnerPoly.Points[2].CopyValuesFrom(w.TopViewEdgesIntersected[2]);
                }
            }
        }

        /// <summary>
        /// Returns true when every pair of walls in the list has directions differing by a multiple
        /// of a right angle, within 1e-3 radians. An empty or single-wall list gives true.
        /// IntersectEach uses the result to decide whether to prune intersection points.
        /// </summary>
        private static bool AllWallsPerpendicular(BaseObjectCollList affectedWalls)
        {
            const double tolerance = 1e-3;

            foreach (IBaseObject baseObj1 in affectedWalls)
            {
                BaseWall w1 = (BaseWall)baseObj1;
                foreach (IBaseObject baseObj2 in affectedWalls)
                {
                    BaseWall w2 = (BaseWall)baseObj2;
                    if (object.ReferenceEquals(w1, w2) == true)
                        continue;

                    // Example: angles 0 and 1.5708 differ by about pi/2 and pass; angles 0 and
                    // 0.7854 differ by pi/4, match none of the listed values, and make the method
                    // return false at once.
                    double angle = Util.Abs(w1.Direction.Angle - w2.Direction.Angle);
                    if (
                        Util.NearZero(angle, tolerance) == false
                        &&
                        Util.NearEqual(angle, Math.PI / 2.0, tolerance) == false
                        &&
                        Util.NearEqual(angle, Math.PI, tolerance) == false
                        &&
                        Util.NearEqual(angle, Math.PI * 2.0, tolerance) == false
                        &&
                        Util.NearEqual(angle, Math.PI * 3.0, tolerance) == false
                        &&
                        Util.NearEqual(angle, Math.PI * 1.5, tolerance) == false
                        )
                        return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Prunes the point list v, taken from a polygon-line intersection, and leaves poly itself
        /// unchanged. A point is dropped when it and the point before it both lie on one polygon
        /// edge, or, if no such pair exists, when both lie on the same side of an edge at equal
        /// non-zero distance from it. Fewer than two points give nothing to compare.
        /// </summary>
        private static void UpdatePolyPointsInLine(Poly2 poly, Vector2List v)
        {
            if (v.Count <= 1)
                return;

            // Points are collected first and removed after both scans, so the indices of v stay
            // stable while it is being scanned.
            Vector2List remove = new Vector2List();
            for (int i = 0; i < poly.PointCount; ++i)
            {
                // ii wraps to 0 so the closing edge from the last point back to point 0 is also
                // tested.
                int ii = i + 1;
                if (ii >= poly.PointCount)
                    ii = 0;

                for (int j = 0; j < v.Count - 1; ++j)
                {
                    // When consecutive points v[j] and v[j+1] both lie on the edge, the later one
                    // is marked. Example: three points all on one edge mark v[1] and v[2], leaving
                    // only v[0].
                    if (v[j].OnLineSegment(poly.Points[i], poly.Points[ii], true) == true
                        && v[j + 1].OnLineSegment(poly.Points[i], poly.Points[ii], true) == true)
                    {
                        if (remove.Contains(v[j + 1]) == false)
                            remove.Add(v[j + 1]);
                    }
                }
            }

            // The parallel test runs only when the on-edge scan marked nothing.
            if (remove.Count == 0)
            {
                for (int i = 0; i < poly.PointCount; ++i)
                {
                    int ii = i + 1;
                    if (ii >= poly.PointCount)
                        ii = 0;

                    for (int j = 0; j < v.Count - 1; ++j)
                    {
                        Line2 line = new Line2(poly.Points[i], poly.Points[ii]);
                        // Both points on the left of the edge line at the same non-zero distance
                        // means the pair runs parallel to that edge; the later point is marked.
                        if (line.OnLeftSide(v[j]) == true
                            && line.OnLeftSide(v[j + 1]) == true)
                        {
                            double dist = line.GetDistanceTo(v[j]);
                            double dist2 = line.GetDistanceTo(v[j + 1]);

                            // A zero distance is excluded, because points on the edge line itself
                            // are the first scan's case.
                            if (Util.NearZero(dist) == false
                                && Util.NearZero(dist2) == false
                                && Util.NearEqual(dist, dist2) == true)
                            {
                                if (remove.Contains(v[j + 1]) == false)
                                    remove.Add(v[j + 1]);
                            }
                        }

                        else if (line.OnLeftSide(v[j]) == false
                            && line.OnLeftSide(v[j + 1]) == false)
                        {
                            double dist = line.GetDistanceTo(v[j]);
                            double dist2 = line.GetDistanceTo(v[j + 1]);

                            if (Util.NearZero(dist) == false
                                && Util.NearZero(dist2) == false
                                && Util.NearEqual(dist, dist2) == true)
                            {
                                if (remove.Contains(v[j + 1]) == false)
                                    remove.Add(v[j + 1]);
                            }
                        }
                    }
                }
            }

            // Each marked point is removed once from v.
            foreach (Vector2 p in remove)
            {
                v.Remove(p);
            }
        }

        /// <summary>
        /// After newBaseWall and baseWall have been joined, fits every other wall in the list
        /// around them. Each such wall that meets newBaseWall at its Beginning or End has that end
        /// restored to its box corners. The part of it covered by the growing union of
        /// already-fitted outlines is then cut away, and its outline is replaced by what remains.
        /// </summary>
        private static void IntersectEach(
            BaseWall newBaseWall, BaseWall baseWall, BaseObjectCollList walls)
        {
            #region Calc Intersected Polygon
            // The union of the two joined outlines is the first shape the other walls are cut
            // against.
            Poly2List polys = Poly2Clipper.Clip(
                Poly2Clipper.OperationType.Union,
                newBaseWall.InnerPoly, baseWall.InnerPoly);

            if (polys == null || polys.Count < 1)
                return;

            // Contours with two points or fewer have no area and are dropped before use.
            Poly2List remove = new Poly2List();

            // i is never changed, so polys[i] below is always the first contour of the union.
            int i = 0;
            foreach (Poly2 p in polys)
            {
                if (p.PointCount <= 2)
                    remove.Add(p);
            }

            foreach (Poly2 p3 in remove)
                polys.Remove(p3);

            if (polys.Count < 1)
                return;
            #endregion

            // Computed once for the whole list; it decides whether the face-line intersection
            // points are pruned for each wall.
            bool allWallsPerpendicular = AllWallsPerpendicular(walls);

            foreach (IBaseObject baseObj in walls)
            {
                BaseWall w = (BaseWall)baseObj;
                // The joined pair itself is not re-cut.
                if (object.ReferenceEquals(w, newBaseWall))
                    continue;
                if (object.ReferenceEquals(w, baseWall))
                    continue;

                // The location comes from w's own record of newBaseWall, so only walls recorded as
                // touching newBaseWall at one of their ends are reshaped.
                IntersectionLocation loc = GetBoxIntersectionLocation(w, newBaseWall);
                if (loc == IntersectionLocation.Beginning)
                {
                    // The start end is reset to box corners 0 and 3 first, so trimming from an
                    // earlier pass does not carry over.
                    AdjustSegments(w, true);

                    // l1 and l2 run along w's two faces, from the end corners back toward the
                    // start corners.
                    Line2 l1 = new Line2(w.TopViewEdgesIntersected[1], w.TopViewEdgesIntersected[0]);
                    Line2 l2 = new Line2(w.TopViewEdgesIntersected[2], w.TopViewEdgesIntersected[3]);

                    // Intersections of the union's first contour with w's face lines.
                    Vector2List v1 = polys[i].IntersectLine(l1, false);
                    Vector2List v2 = polys[i].IntersectLine(l2, false);

                    // Pruning is applied only when all walls meet at right angles.
                    if (allWallsPerpendicular == true)
                    {
                        UpdatePolyPointsInLine(polys[i], v1);
                        UpdatePolyPointsInLine(polys[i], v2);
                    }

                    // p3 is a copy of w's outline whose first and last points are forced onto box
                    // corners 0 and 3, so the start end reaches fully into the junction before the
                    // cut.
                    Vector2 p1 = new Vector2(w.TopViewEdgesIntersected[0]);
                    Vector2 p2 = new Vector2(w.TopViewEdgesIntersected[3]);
                    Poly2 p3 = new Poly2(w.InnerPoly);
                    p3.Points[0].CopyValuesFrom(p1);
                    p3.Points[p3.PointCount - 1].CopyValuesFrom(p2);

                    // Subtracting the union leaves the parts of w outside the joined pair.
                    Poly2List polys2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference,
                                                         new Poly2Ex(p3), polys);
                    if (polys2 != null && polys2.Count > 0)
                    {
                        // With one piece left, it becomes w's outline, rotated so the point
                        // matching w's current point 1 stays at index 1 (UpdateWallPolygon with
                        // mainDir 1).
                        if (polys2.Count == 1)
                            UpdateWallPolygon(w, polys2[0], 1);
                        else
                        {
                            // With several pieces, the first one of at least three points whose
                            // centre lies inside w's current outline is taken; pieces from
                            // elsewhere in the junction are ignored.
                            foreach (Poly2 p33 in polys2)
                            {
                                if (p33.PointCount > 2)
                                {
                                    Vector2 c = p33.GetCenter();
                                    if (w.InnerPoly.IsPointInside(c, false, false) == true)
                                    {
                                        UpdateWallPolygon(w, p33, 1);
                                        break;
                                    }
                                }
                            }
                        }
                    }

                    // The start end is marked joined even when the difference produced nothing and
                    // the outline was left as reset above.
                    w.intersectionHandledBeginning = true;
                }

                // The end case mirrors the start, using corners 1 and 2, anchoring on point 0 and
                // setting the End flag.
                if (loc == IntersectionLocation.End)
                {
                    AdjustSegments(w, false);

                    // The face lines here run from the start corners toward the end corners.
                    Line2 l1 = new Line2(w.TopViewEdgesIntersected[0], w.TopViewEdgesIntersected[1]);
                    Line2 l2 = new Line2(w.TopViewEdgesIntersected[3], w.TopViewEdgesIntersected[2]);

                    Vector2List v1 = polys[i].IntersectLine(l1, false);
                    Vector2List v2 = polys[i].IntersectLine(l2, false);

                    if (allWallsPerpendicular == true)
                    {
                        UpdatePolyPointsInLine(polys[i], v1);
                        UpdatePolyPointsInLine(polys[i], v2);
                    }

                    Vector2 p1 = new Vector2(w.TopViewEdgesIntersected[1]);
                    Vector2 p2 = new Vector2(w.TopViewEdgesIntersected[2]);
                    Poly2 p3 = new Poly2(w.InnerPoly);
                    p3.Points[1].CopyValuesFrom(p1);
                    p3.Points[2].CopyValuesFrom(p2);

                    // p3 has points 1 and 2 forced onto box corners 1 and 2 before the union is
                    // subtracted.
                    Poly2List polys2 = Poly2Clipper.Clip(Poly2Clipper.OperationType.Difference,
                                                         new Poly2Ex(p3), polys);
                    if (polys2 != null && polys2.Count > 0)
                    {
                        if (polys2.Count == 1)
                            UpdateWallPolygon(w, polys2[0], 0);
                        else
                        {
                            foreach (Poly2 p33 in polys2)
                            {
                                if (p33.PointCount > 2)
                                {
                                    Vector2 c = p33.GetCenter();
                                    if (w.InnerPoly.IsPointInside(c, false, false) == true)
                                    {
                                        UpdateWallPolygon(w, p33, 0);
                                        break;
                                    }
                                }
                            }
                        }
                    }

                    // The end is marked joined whether or not a piece was found.
                    w.intersectionHandledEnd = true;
                }

                // Each processed wall's outline is merged into the union, so walls later in the
                // list are cut against everything fitted so far. If Clip throws, the exception is
                // swallowed and the union keeps its previous value.
                try
                {
                    polys = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, new Poly2Ex(w.InnerPoly), polys);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// For every wall in all that is not in affected, resets the outline to its box corners.
        /// Walls already listed as affected keep their reshaped outlines.
        /// </summary>
        private static void BackupWallsPolygons(BaseObjectCollList all, BaseObjectCollList affected)
        {
            foreach (IBaseObject baseObj in all)
            {
                BaseWall w = (BaseWall)baseObj;
                if (affected.Contains(w) == true)
                    continue;

                w.InnerPoly.CopyValuesFrom(w.TopViewEdgesIntersected);
            }
        }

        /// <summary>
        /// Sets the flag for one end to isDone, then recomputes intersectionHandled as true only
        /// when both ends are set. Example: with the beginning already set, a call with atBeginning
        /// false and isDone true makes intersectionHandled true; a call with isDone false always
        /// leaves it false.
        /// </summary>
        private static void IntersectedSet(BaseWall w,
            bool atBeginning, bool isDone)
        {
            if (atBeginning == true)
                w.intersectionHandledBeginning = isDone;
            else
                w.intersectionHandledEnd = isDone;

            w.intersectionHandled = false;
            if (w.intersectionHandledBeginning == true
                && w.intersectionHandledEnd == true)
            {
                w.intersectionHandled = true;
            }
        }

        /// <summary>
        /// Returns the index of the first outline point near v, or -1; it works for outlines of any
        /// length, not only four points.
        /// </summary>
        private static int GetInnerPointsIndex(BaseWall w, Vector2 v)
        {
            for (int i = 0; i < w.InnerPoly.PointCount; ++i)
            {
                if (w.InnerPoly.Points[i].NearEqual(v))
                    return i;
            }

            return -1;
        }

        /// <summary>
        /// poly의 모든 점과 bw.InnerPoly의 모든 점을 비교해서 같은 점이 나타나면
        /// poly의 그 같은 점을 시작점으로 해서 bw.InnerPoly의 점을 재설정함
        /// </summary>
        private static void UpdateWallPolygon(BaseWall bw, Poly2 poly, int mainDir)
        {
            // Finds the point of poly matching bw's current point at index mainDir; without a
            // match, bw's outline is left unchanged.
            int indexAtPoly = -1;
            for (int i = 0; i < poly.PointCount; ++i)
            {
                if (poly.Points[i].NearEqual(bw.InnerPoly.Points[mainDir]))
                {
                    indexAtPoly = i;
                    break;
                }
            }
            if (indexAtPoly < 0)
                return;

            // Steps back mainDir places, wrapping, so that after rotation the matched point sits
            // at index mainDir again. Example: five points, match at index 0, mainDir 1: the start
            // becomes index 4, giving the order 4,0,1,2,3, with the matched point at position 1.
            for (int i = mainDir; i > 0; --i)
            {
                indexAtPoly--;
                if (indexAtPoly < 0)
                    indexAtPoly = poly.PointCount - 1;
            }

            // Copies every point of poly once, in its own winding order, starting from the
            // computed index, then writes the result into bw's outline.
            Poly2 newWallPoly = new Poly2();
            int indexAtWallPoly = indexAtPoly;
            for (int i = 0; i < poly.PointCount; ++i)
            {
                newWallPoly.Points.Add(poly.Points[indexAtWallPoly]);
                indexAtWallPoly++;
                if (indexAtWallPoly >= poly.PointCount)
                    indexAtWallPoly = 0;
            }

            bw.InnerPoly.CopyValuesFrom(newWallPoly);
        }

        /// <summary>
        /// poly의 모든 점이 벽체 양쪽 면의 연장선 위에 놓이는 벽체를 찾음
        /// </summary>
        private static BaseWall FindWallHoldingPoly(BaseObjectCollList walls, Poly2 poly)
        {
            // Returns the first wall in the list whose extended faces carry every point of poly,
            // or null if none does. A poly with no points matches the first wall.
            foreach (IBaseObject baseObj in walls)
            {
                BaseWall w = (BaseWall)baseObj;
                // dir is the unit vector from box corner 0 to corner 1, the wall's length
                // direction.
                Vector2 dir = w.TopViewEdgesIntersected[1].SubtractNormalized(w.TopViewEdgesIntersected[0]);
                // Each face segment is lengthened by 2.0 units at both ends: the 0 to 1 face
                // backward from corner 0 and forward from corner 1, and the other face forward
                // from corner 2 and backward from corner 3.
                Vector2 rightStart = w.TopViewEdgesIntersected[0].AddedToPoint(2.0, dir.Inverted());
                Vector2 rightEnd = w.TopViewEdgesIntersected[1].AddedToPoint(2.0, dir);
                Vector2 leftStart = w.TopViewEdgesIntersected[2].AddedToPoint(2.0, dir);
                Vector2 leftEnd = w.TopViewEdgesIntersected[3].AddedToPoint(2.0, dir.Inverted());

                bool allOnSides = true;
                foreach (Vector2 p in poly.Points)
                {
                    // A point fails only when it lies on neither extended face; one failing point
                    // rules the wall out.
                    if (p.OnLineSegment(rightStart, rightEnd) == false
                        && p.OnLineSegment(leftStart, leftEnd) == false)
                    {
                        allOnSides = false;
                        break;
                    }
                }

                if (allOnSides == true)
                    return w;
            }

            return null;
        }

        /// <summary>
        /// Decides whether two walls touch and reports which corner of w1 (first) meets which
        /// corner of w2 (second). dragged is set when the centre lines overlap end to end, or when
        /// the touching corners' faces run the same way. All three outputs are cleared first, so a
        /// false result leaves first and second at -1.
        /// </summary>
        private static bool IsInTouch(BaseWall w1, BaseWall w2,
            ref int first, ref int second, ref bool dragged)
        {
            first = -1;
            second = -1;
            dragged = false;

            // The centre lines are copied into Line2 values so their endpoints can be tested
            // directly.
            Line2 l1 = new Line2(w1.CenterLine);
            Line2 l2 = new Line2(w2.CenterLine);
            // Each of the four tests checks whether both centre lines lie along one another with
            // overlapping spans, in one arrangement of start and end points; each arrangement
            // fixes a corner pair. If more than one test passes, the last one sets the result.
            if (l1.p1.OnLineSegment(l1.p2, l2.p2) && l2.p1.OnLineSegment(l1.p2, l2.p2))
            {
                dragged = true;
                first = 0;
                second = 3;
            }
            if (l1.p1.OnLineSegment(l1.p2, l2.p1) && l2.p2.OnLineSegment(l1.p2, l2.p1))
            {
                dragged = true;
                first = 0;
                second = 1;
            }
            if (l1.p2.OnLineSegment(l1.p1, l2.p2) && l2.p1.OnLineSegment(l1.p1, l2.p2))
            {
                dragged = true;
                first = 1;
                second = 0;
            }
            if (l1.p2.OnLineSegment(l1.p1, l2.p1) && l2.p2.OnLineSegment(l1.p1, l2.p1))
            {
                dragged = true;
                first = 1;
                second = 2;
            }

            // An overlapping layout is reported as touching without checking corners.
            if (dragged == true)
                return true;

            // Searches for a corner of w1 that coincides with a corner of w2. A match ends only
            // the inner loop. Once a pair is known, each later i tests only w2's corner 0 before
            // leaving the inner loop, and a hit there replaces the pair.
            for (int i = 0; i < 4; ++i)
            {
                for (int j = 0; j < 4; ++j)
                {
                    if (w1.TopViewEdgesIntersected[i].NearEqual(w2.TopViewEdgesIntersected[j]))
                    {
                        first = i;
                        second = j;
                        break;
                    }

                    if (first > -1 && second > -1)
                        break;
                }
            }

            // With no shared corner, the walls are not in touch.
            if (first < 0 || second < 0)
                return false;

            // dir1 and dir2 are the directions of the faces running through the touching corners,
            // taken from the raw TopViewEdges. Corner pairs not listed in the switch leave them
            // null.
            Vector2 dir1 = null;
            Vector2 dir2 = null;
            switch (first)
            {
                case 0:
                    switch (second)
                    {
                        case 1:
                            dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                            dir2 = w2.TopViewEdges[1].SubtractNormalized(w2.TopViewEdges[0]);
                            break;
                        case 3:
                            dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                            dir2 = w2.TopViewEdges[3].SubtractNormalized(w2.TopViewEdges[2]);
                            break;
                    }
                    break;
                case 1:
                    switch (second)
                    {
                        case 0:
                            dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                            dir2 = w2.TopViewEdges[1].SubtractNormalized(w2.TopViewEdges[0]);
                            break;
                        case 2:
                            dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                            dir2 = w2.TopViewEdges[3].SubtractNormalized(w2.TopViewEdges[2]);
                            break;
                    }
                    break;
                case 2:
                    switch (second)
                    {
                        case 1:
                            dir1 = w1.TopViewEdges[2].SubtractNormalized(w1.TopViewEdges[3]);
                            dir2 = w2.TopViewEdges[0].SubtractNormalized(w2.TopViewEdges[1]);
                            break;
                        case 3:
                            dir1 = w1.TopViewEdges[2].SubtractNormalized(w1.TopViewEdges[3]);
                            dir2 = w2.TopViewEdges[2].SubtractNormalized(w2.TopViewEdges[3]);
                            break;
                    }
                    break;
                case 3:
                    switch (second)
                    {
                        case 0:
                            dir1 = w1.TopViewEdges[3].SubtractNormalized(w1.TopViewEdges[2]);
                            dir2 = w2.TopViewEdges[1].SubtractNormalized(w2.TopViewEdges[0]);
                            break;
                        case 2:
                            dir1 = w1.TopViewEdges[3].SubtractNormalized(w1.TopViewEdges[2]);
                            dir2 = w2.TopViewEdges[3].SubtractNormalized(w2.TopViewEdges[2]);
                            break;
                    }
                    break;
            }

            // Same face direction at the shared corner means the walls continue one another rather
            // than meeting at an angle; callers treat that like an overlap.
            if (dir1 != null && dir2 != null && dir1.NearEqual(dir2))
                dragged = true;

            // Any shared corner makes the walls count as touching, whatever dragged ends up as.
            return true;
        }

        /// <summary>
        /// 맞닿은 벽체 쌍을 찾음
        /// 1. 겹친 벽체 중 같은 타입 2. 모서리로 닿은 벽체 중 같은 타입
        /// 3. 겹친 벽체 중 완전외벽/불완전외벽 4. 모서리로 닿은 벽체 중 완전외벽/불완전외벽
        /// </summary>
        private static void FindTouchingWallPair(BaseObjectCollList walls,
            ref int idx0, ref int idx1, ref bool dragged)
        {
            // Defaults apply when no pair qualifies: the first two walls of the list. In that case
            // dragged keeps whatever the last IsInTouch call left in it, or false if the list has
            // fewer than two walls.
            idx0 = 0;
            idx1 = 1;
            dragged = false;

            int first = -1;
            int second = -1;

            // Four passes in priority order, and the first hit returns. Example: two walls that
            // only share a corner and are both Inner are found in pass 1, unless some overlapping
            // pair is found in pass 0 first.
            for (int pass = 0; pass < 4; ++pass)
            {
                // Even passes accept only overlapping or same-direction pairs, odd passes only
                // plain corner contact.
                bool wantDragged = (pass % 2) == 0;
                // The last two passes accept only a CompleteOuter and PartialOuter mix; the first
                // two require equal types.
                bool mixedOuter = pass >= 2;

                for (int i = 0; i < walls.Count - 1; ++i)
                {
                    BaseWall w1 = (BaseWall)walls[i];
                    for (int j = i + 1; j < walls.Count; ++j)
                    {
                        BaseWall w2 = (BaseWall)walls[j];
                        if (IsInTouch(w1, w2, ref first, ref second, ref dragged) == false
                            || dragged != wantDragged)
                            continue;

                        // Corners 0 and 3 are a wall's beginning, so each wall's type is taken at
                        // the end where it touches the other.
                        BuildingWallType wallType1 = GetWallType(w1, first == 0 || first == 3);
                        BuildingWallType wallType2 = GetWallType(w2, second == 0 || second == 3);

                        bool match;
                        if (mixedOuter == true)
                            match = (wallType1 == BuildingWallType.CompleteOuter && wallType2 == BuildingWallType.PartialOuter) ||
                                    (wallType1 == BuildingWallType.PartialOuter && wallType2 == BuildingWallType.CompleteOuter);
                        else
                            match = wallType1 == wallType2;

                        if (match == true)
                        {
                            idx0 = i;
                            idx1 = j;
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Handles a wall (w2) whose end meets the face of a wall running through (w1). It finds
        /// the first box corner of w2 lying on one of w1's faces, meets w2's opposite face line
        /// with that face, and moves w2's opposite corner at the same end onto that point. It
        /// returns true once a corner was found, even if the lines did not meet.
        /// </summary>
        private static bool AdjustIntersectionSegment(BaseWall w1, BaseWall w2)
        {
            int corner = -1;
            int side = -1;

            // For each w2 corner, w1's 0 to 1 face is tried before its 2 to 3 face; side records
            // which one matched, so side and side+1 name that face's corners.
            for (int i = 0; i < 4; ++i)
            {
                if (w2.TopViewEdgesIntersected[i].OnLineSegment(w1.TopViewEdgesIntersected[0], w1.TopViewEdgesIntersected[1]))
                {
                    corner = i;
                    side = 0;
                    break;
                }
                if (w2.TopViewEdgesIntersected[i].OnLineSegment(w1.TopViewEdgesIntersected[2], w1.TopViewEdgesIntersected[3]))
                {
                    corner = i;
                    side = 2;
                    break;
                }
            }

            // No corner of w2 lies on either face of w1, so this junction is not the through-wall
            // case.
            if (corner == -1)
                return false;

            Intersection2.LineIntersectionResult res;
            // Corners 0 and 1 sit on w2's 0 to 1 face, so the opposite face 2 to 3 is intersected;
            // corners 2 and 3 use the 0 to 1 face. The point moved is the opposite corner at the
            // same end: 0 moves 3, 1 moves 2, 2 moves 1, 3 moves 0.
            switch (corner)
            {
                case 0:
                    res = Intersection2.IntersectionTwoLines(
                        w1.TopViewEdgesIntersected[side], w1.TopViewEdgesIntersected[side + 1],
                        w2.TopViewEdgesIntersected[2], w2.TopViewEdgesIntersected[3]);
                    if (res.Hit)
                    {
                        // A three-point outline gets the point appended as its fourth point
                        // instead of overwriting index 3.
                        if (w2.InnerPoly.PointCount < 4)
                            w2.InnerPoly.Points.Add(res.IntersectionPoint);
                        else
                            w2.InnerPoly.Points[3].CopyValuesFrom(res.IntersectionPoint);
                    }
                    break;
                case 1:
                    res = Intersection2.IntersectionTwoLines(
                        w1.TopViewEdgesIntersected[side], w1.TopViewEdgesIntersected[side + 1],
                        w2.TopViewEdgesIntersected[2], w2.TopViewEdgesIntersected[3]);
                    if (res.Hit)
                        w2.InnerPoly.Points[2].CopyValuesFrom(res.IntersectionPoint);
                    break;
                case 2:
                    res = Intersection2.IntersectionTwoLines(
                        w1.TopViewEdgesIntersected[side], w1.TopViewEdgesIntersected[side + 1],
                        w2.TopViewEdgesIntersected[0], w2.TopViewEdgesIntersected[1]);
                    if (res.Hit)
                        w2.InnerPoly.Points[1].CopyValuesFrom(res.IntersectionPoint);
                    break;
                case 3:
                    res = Intersection2.IntersectionTwoLines(
                        w1.TopViewEdgesIntersected[side], w1.TopViewEdgesIntersected[side + 1],
                        w2.TopViewEdgesIntersected[0], w2.TopViewEdgesIntersected[1]);
                    if (res.Hit)
                        w2.InnerPoly.Points[0].CopyValuesFrom(res.IntersectionPoint);
                    break;
            }

            return true;
        }

        /// <summary>
        /// Joins the two walls of a touching pair. With alignNormal, the walls overlap or continue
        /// one another, so an end is snapped to the other wall's corners or squared off by wall
        /// thickness. Otherwise the two faces not through the shared corner are met at one point,
        /// which both walls take.
        /// </summary>
        private static bool AdjustIntersectionSegments(BaseWall w1, BaseWall w2, bool alignNormal)
        {
            int first = -1;
            int second = -1;
            Vector2 v = null;

            // This branch returns true whether or not any layout or corner pair applied.
            if (alignNormal == true)
            {
                bool draggedCase = false;

                Line2 l1 = new Line2(w1.CenterLine);
                Line2 l2 = new Line2(w2.CenterLine);
                // The overlapping layouts copy two of w2's box corners onto w1's start (points 0
                // and 3) or end (points 1 and 2), in the order each layout needs. When several
                // tests pass, the later copies overwrite the earlier ones.
                if (l1.p1.OnLineSegment(l1.p2, l2.p2) && l2.p1.OnLineSegment(l1.p2, l2.p2))
                {
                    w1.InnerPoly.Points[0].CopyValuesFrom(w2.TopViewEdgesIntersected[3]);
                    w1.InnerPoly.Points[3].CopyValuesFrom(w2.TopViewEdgesIntersected[0]);
                    draggedCase = true;
                }
                if (l1.p1.OnLineSegment(l1.p2, l2.p1) && l2.p2.OnLineSegment(l1.p2, l2.p1))
                {
                    w1.InnerPoly.Points[0].CopyValuesFrom(w2.TopViewEdgesIntersected[1]);
                    w1.InnerPoly.Points[3].CopyValuesFrom(w2.TopViewEdgesIntersected[2]);
                    draggedCase = true;
                }
                if (l1.p2.OnLineSegment(l1.p1, l2.p2) && l2.p1.OnLineSegment(l1.p1, l2.p2))
                {
                    w1.InnerPoly.Points[1].CopyValuesFrom(w2.TopViewEdgesIntersected[0]);
                    w1.InnerPoly.Points[2].CopyValuesFrom(w2.TopViewEdgesIntersected[3]);
                    draggedCase = true;
                }
                if (l1.p2.OnLineSegment(l1.p1, l2.p1) && l2.p2.OnLineSegment(l1.p1, l2.p1))
                {
                    w1.InnerPoly.Points[1].CopyValuesFrom(w2.TopViewEdgesIntersected[2]);
                    w1.InnerPoly.Points[2].CopyValuesFrom(w2.TopViewEdgesIntersected[1]);
                    draggedCase = true;
                }

                // Without an overlap, the pair must share a corner; IsInTouch supplies it, and its
                // dragged output is not read here.
                if (draggedCase == false)
                {
                    Vector2 dir1, dir2;
                    bool needNormalCheck = false;
                    if (IsInTouch(w1, w2, ref first, ref second, ref needNormalCheck) == true)
                    {
                        switch (first)
                        {
                            case 0:
                                switch (second)
                                {
                                    case 1:
                                        dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                                        dir2 = w2.TopViewEdges[1].SubtractNormalized(w2.TopViewEdges[0]);
                                        // The other corner at each wall's touching end is rebuilt
                                        // by moving the touching-side corner a full Thickness
                                        // along the perpendicular of its face. Example: Thickness
                                        // 200 and dir1 of (1,0) place w1's point 3 200 units from
                                        // point 0 along dir1.Perpendiculared(). The end edge comes
                                        // out square to the face.
                                        w1.InnerPoly.Points[3] = w1.InnerPoly.Points[0].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[2] = w2.InnerPoly.Points[1].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                    case 3:
                                        dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                                        dir2 = w2.TopViewEdges[3].SubtractNormalized(w2.TopViewEdges[2]);
                                        w1.InnerPoly.Points[3] = w1.InnerPoly.Points[0].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[0] = w2.InnerPoly.Points[3].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                }
                                break;
                            case 1:
                                switch (second)
                                {
                                    case 0:
                                        dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                                        dir2 = w2.TopViewEdges[1].SubtractNormalized(w2.TopViewEdges[0]);
                                        w1.InnerPoly.Points[2] = w1.InnerPoly.Points[1].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[3] = w2.InnerPoly.Points[0].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                    case 2:
                                        dir1 = w1.TopViewEdges[1].SubtractNormalized(w1.TopViewEdges[0]);
                                        dir2 = w2.TopViewEdges[3].SubtractNormalized(w2.TopViewEdges[2]);
                                        w1.InnerPoly.Points[2] = w1.InnerPoly.Points[1].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[1] = w2.InnerPoly.Points[2].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                }
                                break;
                            case 2:
                                switch (second)
                                {
                                    case 1:
                                        dir1 = w1.TopViewEdges[3].SubtractNormalized(w1.TopViewEdges[2]);
                                        dir2 = w2.TopViewEdges[1].SubtractNormalized(w2.TopViewEdges[0]);
                                        w1.InnerPoly.Points[1] = w1.InnerPoly.Points[2].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[2] = w2.InnerPoly.Points[1].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                    case 3:
                                        dir1 = w1.TopViewEdges[3].SubtractNormalized(w1.TopViewEdges[2]);
                                        dir2 = w2.TopViewEdges[3].SubtractNormalized(w2.TopViewEdges[2]);
                                        w1.InnerPoly.Points[1] = w1.InnerPoly.Points[2].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[0] = w2.InnerPoly.Points[3].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                }
                                break;
                            case 3:
                                switch (second)
                                {
                                    case 0:
                                        dir1 = w1.TopViewEdges[3].SubtractNormalized(w1.TopViewEdges[2]);
                                        dir2 = w2.TopViewEdges[1].SubtractNormalized(w2.TopViewEdges[0]);
                                        w1.InnerPoly.Points[0] = w1.InnerPoly.Points[3].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[3] = w2.InnerPoly.Points[0].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                    case 2:
                                        dir1 = w1.TopViewEdges[3].SubtractNormalized(w1.TopViewEdges[2]);
                                        dir2 = w2.TopViewEdges[3].SubtractNormalized(w2.TopViewEdges[2]);
                                        w1.InnerPoly.Points[0] = w1.InnerPoly.Points[3].AddedToPoint(
                                            w1.Thickness, dir1.Perpendiculared());
                                        w2.InnerPoly.Points[1] = w2.InnerPoly.Points[2].AddedToPoint(
                                            w2.Thickness, dir2.Perpendiculared());
                                        break;
                                }
                                break;
                        }
                    }
                }

                return true;
            }

            else
            {
                // Mitre case: the opposite faces of the two walls are intersected and both walls
                // take the point.
                bool needNormalCheck = false;
                v = null;
                if (IsInTouch(w1, w2, ref first, ref second,
                    ref needNormalCheck) == true)
                {
                    // Walls continuing in the same direction have parallel opposite faces with no
                    // single meeting point, so the join is refused.
                    if (needNormalCheck == true)
                        return false;

                    switch (first)
                    {
                        case 0:
                            switch (second)
                            {
                                case 1:
                                    // Example for w1 corner 0 meeting w2 corner 1: w1's face 2 to
                                    // 3 and w2's face 3 to 2 are intersected, and w1's point 3 and
                                    // w2's point 2 both move there, closing the joint on the far
                                    // side.
                                    v = GetLineIntersection(w1, 2, 3,
                                                            w2, 3, 2);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[3].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[2].CopyValuesFrom(v);
                                    }
                                    break;
                                case 3:
                                    v = GetLineIntersection(w1, 2, 3,
                                                            w2, 1, 0);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[3].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[0].CopyValuesFrom(v);
                                    }
                                    break;
                            }
                            break;
                        case 1:
                            switch (second)
                            {
                                case 0:
                                    v = GetLineIntersection(w1, 3, 2,
                                                            w2, 2, 3);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[2].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[3].CopyValuesFrom(v);
                                    }
                                    break;
                                case 2:
                                    v = GetLineIntersection(w1, 3, 2,
                                                            w2, 0, 1);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[2].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[1].CopyValuesFrom(v);
                                    }
                                    break;
                            }
                            break;
                        case 2:
                            switch (second)
                            {
                                case 1:
                                    v = GetLineIntersection(w1, 0, 1,
                                                            w2, 3, 2);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[1].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[2].CopyValuesFrom(v);
                                    }
                                    break;
                                case 3:
                                    v = GetLineIntersection(w1, 0, 1,
                                                            w2, 1, 0);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[1].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[0].CopyValuesFrom(v);
                                    }
                                    break;
                            }
                            break;
                        case 3:
                            switch (second)
                            {
                                case 0:
                                    v = GetLineIntersection(w1, 1, 0,
                                                            w2, 2, 3);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[0].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[3].CopyValuesFrom(v);
                                    }
                                    break;
                                case 2:
                                    v = GetLineIntersection(w1, 1, 0,
                                                            w2, 0, 1);
                                    if (v != null)
                                    {
                                        w1.InnerPoly.Points[0].CopyValuesFrom(v);
                                        w2.InnerPoly.Points[1].CopyValuesFrom(v);
                                    }
                                    break;
                            }
                            break;
                    }
                }

                // True only when one of the eight listed corner pairs produced an intersection
                // point; untouched walls or other corner pairs give false.
                return v != null;
            }
        }

        /// <summary>
        /// After the touching pair at index1 and index2 has been joined, fits every other wall of
        /// the junction. Each one's touching end is restored to whichever corners keep its faces
        /// longer; the pair's union (poly) is then subtracted, and the remainder becomes its
        /// outline, starting on the 0 to 1 face. Rebuilt walls are added to affected.
        /// </summary>
        private static void AdjustIntersectionSegments(
            BaseObjectCollList affectedWalls, int index1, int index2, Poly2 poly, BaseObjectCollList affected)
        {
            for (int i = 0; i < affectedWalls.Count; ++i)
            {
                if (i == index1 || i == index2)
                    continue;

                BaseWall w = (BaseWall)affectedWalls[i];

                int idx1 = -1;
                int idx2 = -1;
                bool dragged = false;

                // The touching end is found against the first wall of the pair.
                IsInTouch(w, (BaseWall)affectedWalls[index1], ref idx1, ref idx2, ref dragged);
                if (idx1 >= 0 && idx2 >= 0)
                {
                    // First-wall corners 0 or 3 mean the touching end is the start, so points 0
                    // and the last point are reset; otherwise points 1 and 2 are.
                    if (idx1 == 0 || idx1 == 3)
                    {
                        // Each point takes the intersected or the raw corner, whichever lies
                        // farther from the far end of its face. Example: intersected corner 0 is
                        // 10 from intersected corner 1 and raw corner 0 is 9 from it, so the
                        // intersected corner is used.
                        if (w.TopViewEdgesIntersected[0].GetDistanceTo(w.TopViewEdgesIntersected[1]) > w.TopViewEdges[0].GetDistanceTo(w.TopViewEdgesIntersected[1]))
                        {
                            w.InnerPoly.Points[0].CopyValuesFrom(w.TopViewEdgesIntersected[0]);
                        }

                        else
                        {
                            w.InnerPoly.Points[0].CopyValuesFrom(w.TopViewEdges[0]);
                        }

                        if (w.TopViewEdgesIntersected[3].GetDistanceTo(w.TopViewEdgesIntersected[2]) > w.TopViewEdges[3].GetDistanceTo(w.TopViewEdgesIntersected[2]))
                        {
                            // The last point is used rather than index 3, because corner 3 is the
                            // final point even when extra points were inserted.
                            w.InnerPoly.Points[w.InnerPoly.PointCount - 1].CopyValuesFrom(w.TopViewEdgesIntersected[3]);
                        }

                        else
                        {
                            w.InnerPoly.Points[w.InnerPoly.PointCount - 1].CopyValuesFrom(w.TopViewEdges[3]);
                        }
                    }

                    else
                    {
                        // Same choice for the end corners, measured from the intersected start
                        // corners.
                        if (w.TopViewEdgesIntersected[1].GetDistanceTo(w.TopViewEdgesIntersected[0]) > w.TopViewEdges[1].GetDistanceTo(w.TopViewEdgesIntersected[0]))
                        {
                            w.InnerPoly.Points[1].CopyValuesFrom(w.TopViewEdgesIntersected[1]);
                        }

                        else
                        {
                            w.InnerPoly.Points[1].CopyValuesFrom(w.TopViewEdges[1]);
                        }

                        if (w.TopViewEdgesIntersected[2].GetDistanceTo(w.TopViewEdgesIntersected[3]) > w.TopViewEdges[2].GetDistanceTo(w.TopViewEdgesIntersected[3]))
                        {
                            w.InnerPoly.Points[2].CopyValuesFrom(w.TopViewEdgesIntersected[2]);
                        }

                        else
                        {
                            w.InnerPoly.Points[2].CopyValuesFrom(w.TopViewEdges[2]);
                        }
                    }
                }

                else
                {
                    // Only when the wall does not touch the first wall of the pair is the second
                    // one tried. IsInTouch clears its outputs on entry, so this call alone
                    // decides.
                    IsInTouch(w, (BaseWall)affectedWalls[index2], ref idx1, ref idx2, ref dragged);
                    if (idx1 >= 0 && idx2 >= 0)
                    {
                        if (idx1 == 0 || idx1 == 3)
                        {
                            if (w.TopViewEdgesIntersected[0].GetDistanceTo(w.TopViewEdgesIntersected[1]) > w.TopViewEdges[0].GetDistanceTo(w.TopViewEdgesIntersected[1]))
                            {
                                w.InnerPoly.Points[0].CopyValuesFrom(w.TopViewEdgesIntersected[0]);
                            }

                            else
                            {
                                w.InnerPoly.Points[0].CopyValuesFrom(w.TopViewEdges[0]);
                            }

                            if (w.TopViewEdgesIntersected[3].GetDistanceTo(w.TopViewEdgesIntersected[2]) > w.TopViewEdges[3].GetDistanceTo(w.TopViewEdgesIntersected[2]))
                            {
                                w.InnerPoly.Points[w.InnerPoly.PointCount - 1].CopyValuesFrom(w.TopViewEdgesIntersected[3]);
                            }

                            else
                            {
                                w.InnerPoly.Points[w.InnerPoly.PointCount - 1].CopyValuesFrom(w.TopViewEdges[3]);
                            }
                        }

                        else
                        {
                            if (w.TopViewEdgesIntersected[1].GetDistanceTo(w.TopViewEdgesIntersected[0]) > w.TopViewEdges[1].GetDistanceTo(w.TopViewEdgesIntersected[0]))
                            {
                                w.InnerPoly.Points[1].CopyValuesFrom(w.TopViewEdgesIntersected[1]);
                            }

                            else
                            {
                                w.InnerPoly.Points[1].CopyValuesFrom(w.TopViewEdges[1]);
                            }

                            if (w.TopViewEdgesIntersected[2].GetDistanceTo(w.TopViewEdgesIntersected[3]) > w.TopViewEdges[2].GetDistanceTo(w.TopViewEdgesIntersected[3]))
                            {
                                w.InnerPoly.Points[2].CopyValuesFrom(w.TopViewEdgesIntersected[2]);
                            }

                            else
                            {
                                w.InnerPoly.Points[2].CopyValuesFrom(w.TopViewEdges[2]);
                            }
                        }
                    }
                }

                // Subtracting the joined pair's union leaves the part of this wall outside the
                // junction.
                Poly2Ex result = Poly2Clipper.Clip
                    (Poly2Clipper.OperationType.Difference, new Poly2Ex(w.InnerPoly), new Poly2Ex(poly));
                // Nothing left means the wall lies inside the union; it is skipped without being
                // marked affected.
                if (result == null || result.ContourCount == 0)
                    continue;

                int index = -1;
                // v is the wall's length direction along its 0 to 1 face.
                Vector2 v = w.TopViewEdgesIntersected[1].SubtractNormalized(w.TopViewEdgesIntersected[0]);

                for (int j = 0; j < result.Contours[0].PointCount; ++j)
                {
                    int jj = j + 1;
                    if (jj >= result.Contours[0].PointCount)
                        jj = 0;

                    // Finds the first edge of contour 0 pointing the same way as the 0 to 1 face;
                    // its start becomes the outline's first point.
                    if (result.Contours[0].Points[jj].SubtractNormalized(result.Contours[0].Points[j]).NearEqual(v))
                    {
                        index = j;
                        break;
                    }
                }

                // Without such an edge the outline stays as reset above, and the wall is not
                // recorded as affected.
                if (index >= 0)
                {
                    // The old first point is kept before Clear so the two-contour result can be
                    // rotated back to start there.
                    Vector2 point = w.InnerPoly.Points[0];
                    w.InnerPoly.Points.Clear();

                    // Two contours mean the subtraction split the wall into two pieces, which are
                    // stitched into a single outline.
                    if (result.ContourCount == 2)
                    {
                        Vector2 direction = new Vector2(w.Direction);

                        int idx0 = 0;
                        int idx1b0 = 1;
                        // idx0 and idx1b0 mark the first edge of contour 0 parallel or opposite to
                        // w.Direction; if none is found, the edge from point 0 to point 1 is used.
                        for (int j = 0; j < result.Contours[0].PointCount - 1; ++j)
                        {
                            Vector2 v1 = result.Contours[0].Points[j + 1].SubtractNormalized(result.Contours[0].Points[j]);
                            if (v1.NearEqual(direction) ||
                                v1.NearEqual(direction.Inverted())
                                )
                            {
                                idx0 = j; idx1b0 = j + 1;
                                break;
                            }
                        }

                        // Collects eight points in order: that edge of contour 0, the points at
                        // the same indices in contour 1, the next two points of contour 1, and the
                        // next two points of contour 0. Indices wrap at each contour's length.
                        Poly2 polyForBreak = new Poly2();
                        polyForBreak.Points.Add(result.Contours[0].Points[idx0]);
                        polyForBreak.Points.Add(result.Contours[0].Points[idx1b0]);

                        polyForBreak.Points.Add(result.Contours[1].Points[idx0]);
                        polyForBreak.Points.Add(result.Contours[1].Points[idx1b0]);

                        int idx0b = idx1b0 + 1;
                        if (idx0b >= result.Contours[1].PointCount)
                            idx0b = 0;

                        int idx1b = idx0b + 1;
                        if (idx1b >= result.Contours[1].PointCount)
                            idx1b = 0;

                        polyForBreak.Points.Add(result.Contours[1].Points[idx0b]);
                        polyForBreak.Points.Add(result.Contours[1].Points[idx1b]);

                        idx0 = idx1b0 + 1;
                        if (idx0 >= result.Contours[0].PointCount)
                            idx0 = 0;

                        idx1b0 = idx0 + 1;
                        if (idx1b0 >= result.Contours[0].PointCount)
                            idx1b0 = 0;

                        polyForBreak.Points.Add(result.Contours[0].Points[idx0]);
                        polyForBreak.Points.Add(result.Contours[0].Points[idx1b0]);
                        // RemoveUnnecessaryPoints then drops the points it finds redundant, such
                        // as those added twice at the seams.
                        polyForBreak.RemoveUnnecessaryPoints();

                        // The stitched outline is rotated to start at the saved old first point;
                        // if that point is not present, it starts at index 0.
                        int startIdx = 0;
                        for (int j = 0; j < polyForBreak.PointCount; ++j)
                        {
                            if (polyForBreak.Points[j].NearEqual(point))
                            {
                                startIdx = j;
                                break;
                            }
                        }

                        for (int j = 0; j < polyForBreak.PointCount; ++j)
                        {
                            w.InnerPoly.Points.Add(polyForBreak.Points[startIdx]);
                            startIdx++;
                            if (startIdx >= polyForBreak.PointCount)
                                startIdx = 0;
                        }
                    }

                    else
                    {
                        // With one piece, its points are copied in winding order, starting at the
                        // edge found above.
                        for (int j = 0; j < result.Contours[0].PointCount; ++j)
                        {
                            w.InnerPoly.Points.Add(result.Contours[0].Points[index]);
                            index++;
                            if (index >= result.Contours[0].PointCount)
                                index = 0;
                        }
                    }

                    // Only walls rebuilt here are recorded as affected.
                    AddWallToAffectedCollection(w, affected);
                }
            }
        }

        /// <summary>
        /// End-by-end join used by UpdateOneWall. It gathers the walls meeting baseWall at one end,
        /// plus the walls meeting each of those at the same place, marks all those ends handled,
        /// and joins either a touching pair or the through-wall case. The remaining walls of that
        /// junction are then fitted around the result.
        /// </summary>
        private static void IntersectWallEnd(BaseWall baseWall,
            BaseObjectCollList affectedWalls, bool atBeginning
            )
        {
            // Each end is joined at most once per pass; a neighbour's earlier visit may already
            // have set the flag.
            if (atBeginning == true && baseWall.intersectionHandledBeginning == true)
                return;
            if (atBeginning == false && baseWall.intersectionHandledEnd == true)
                return;

            IntersectionLocation location = atBeginning ? IntersectionLocation.Beginning : IntersectionLocation.End;

            int index1 = -1;
            bool dragged = false;
            BaseObjectCollList walls = new BaseObjectCollList();

            // Only records at the requested end of baseWall are used.
            foreach (IntersectionWall s in baseWall.intersectedWalls)
            {
                if (s.Location != location)
                    continue;

                // Guids are resolved through baseWall's Document; records whose object is missing
                // or not a wall are skipped.
                BaseWall w = ((BaseObject)baseWall).Document.FindBaseObjectByGuid(s.WallGuid) as BaseWall;
                if (w == null)
                    continue;

                AddWallToAffectedCollection(w, walls);
                // loc1 is where baseWall meets w, read from w's own records.
                IntersectionLocation loc1 = GetBoxIntersectionLocation(w, baseWall);
                // Between means baseWall's end lands partway along w, so w runs through the
                // junction. index1 keeps the position of the last such wall found.
                if (loc1 == IntersectionLocation.Between)
                {
                    dragged = true;
                    index1 = walls.IndexOf(w);
                }

                // w's Beginning flag is set when loc1 is Beginning; any other location, Between
                // included, sets its End flag.
                IntersectedSet(w, loc1 == IntersectionLocation.Beginning, true);

                // Second ring: the walls meeting w at that same location, other than baseWall,
                // belong to the same junction and are pulled in with their ends marked.
                foreach (IntersectionWall s2 in w.intersectedWalls)
                {
                    if (s2.WallGuid == baseWall.ObjectGuid)
                        continue;
                    if (s2.Location != loc1)
                        continue;

                    BaseWall w2 = ((BaseObject)baseWall).Document.FindBaseObjectByGuid(s2.WallGuid) as BaseWall;
                    if (w2 == null)
                        continue;

                    IntersectionLocation loc2 = GetBoxIntersectionLocation(w2, w);
                    IntersectedSet(w2, loc2 == IntersectionLocation.Beginning, true);
                    AddWallToAffectedCollection(w2, walls);
                }
            }

            // baseWall's end is marked before any geometry runs, so the early returns below still
            // leave it handled.
            IntersectedSet(baseWall, atBeginning, true);

            // No neighbours at this end: nothing to join.
            if (walls.Count == 0)
                return;

            // A single neighbour only gets its end flag set again; its outline is not reshaped
            // here.
            if (walls.Count == 1)
            {
                IntersectionLocation intersectLocation = GetBoxIntersectionLocation((BaseWall)walls[0], baseWall);
                IntersectedSet((BaseWall)walls[0], intersectLocation == IntersectionLocation.Beginning, true);
                return;
            }

            // baseWall is placed at index 0, which shifts every neighbour up by one.
            walls.Insert(0, baseWall);

            if (dragged == false)
            {
                int idx0 = 0; int idx1 = 1; bool isDragged = false;
                // Picks the pair to join by the priority order in FindTouchingWallPair.
                FindTouchingWallPair(walls, ref idx0, ref idx1, ref isDragged);
                // The pair's dragged result chooses snapping or mitring. A failed join stops here
                // without recording either wall as affected.
                if (AdjustIntersectionSegments((BaseWall)walls[idx0], (BaseWall)walls[idx1], isDragged) == false)
                    return;

                AddWallToAffectedCollection((BaseWall)walls[idx0], affectedWalls);
                AddWallToAffectedCollection((BaseWall)walls[idx1], affectedWalls);

                // The union of the joined pair becomes the shape every other wall in the junction
                // is cut against; only its first contour is passed on.
                Poly2Ex result = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union,
                                                   new Poly2Ex(((BaseWall)walls[idx0]).InnerPoly),
                                                   new Poly2Ex(((BaseWall)walls[idx1]).InnerPoly));
                if (result == null || result.ContourCount == 0)
                    return;

                AdjustIntersectionSegments(walls, idx0, idx1, result.Contours[0], affectedWalls);
            }

            else
            {
                // The through-wall case needs at least one further wall besides baseWall and the
                // through wall.
                if (walls.Count <= 2)
                    return;

                // +1 because baseWall was inserted at index 0. Example: a through wall found at
                // position 1 moves to position 2.
                index1 += 1;
                // baseWall is passed as w2, so its corner lying on the through wall's face pulls
                // its opposite corner onto that face.
                if (AdjustIntersectionSegment((BaseWall)walls[index1], (BaseWall)walls[0]) == false)
                    return;

                AddWallToAffectedCollection((BaseWall)walls[0], affectedWalls);
                AddWallToAffectedCollection((BaseWall)walls[index1], affectedWalls);

                Poly2Ex result = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union,
                                               new Poly2Ex(((BaseWall)walls[0]).InnerPoly),
                                               new Poly2Ex(((BaseWall)walls[index1]).InnerPoly));
                if (result == null || result.ContourCount == 0)
                    return;

                // The remaining walls are fitted around the union of baseWall and the through
                // wall.
                AdjustIntersectionSegments(walls, 0, index1, result.Contours[0], affectedWalls);
            }
        }

        /// <summary>
        /// Joins both ends of one wall, beginning first, unless both were already handled earlier
        /// in the pass.
        /// </summary>
        private static void IntersectAll(BaseWall baseWall,
            BaseObjectCollList affectedWalls, BFoil foil
            )
        {
            if (baseWall.intersectionHandled == true)
                return;

            IntersectWallEnd(baseWall, affectedWalls, true);
            IntersectWallEnd(baseWall, affectedWalls, false);
        }

        /// <summary>
        /// Glues w1's end to w2's end when the two walls continue in line. w1's touching corner
        /// takes w2's corner, and w1's other corner at that end is rebuilt Thickness along normal.
        /// w2's other corner follows only when the thicknesses match, so walls of different
        /// thickness keep their own far corners.
        /// </summary>
        private static void AlignWallEnd(BaseWall w1, BaseWall w2,
            int corner1, int corner2, int otherCorner1, int otherCorner2, Vector2 normal)
        {
            w1.InnerPoly.Points[corner1].CopyValuesFrom(w2.InnerPoly.Points[corner2]);
            w1.InnerPoly.Points[otherCorner1].CopyValuesFrom(
                w1.InnerPoly.Points[corner1].AddedToPoint(w1.Thickness, normal));
            // Example: w1 Thickness 200 and w2 Thickness 150 leave w2's corner where it was; 200
            // and 200 make both walls share the whole end edge.
            if (Util.NearEqual(w1.Thickness, w2.Thickness))
                w2.InnerPoly.Points[otherCorner2].CopyValuesFrom(w1.InnerPoly.Points[otherCorner1]);
        }

        /// <summary>
        /// Joins the end of w1 at loc1 to the end of w2 at loc2 and sets both ends' flags when it
        /// succeeds. In-line walls are glued with AlignWallEnd; otherwise matching face lines are
        /// intersected and both walls take the two corner points.
        /// </summary>
        private static void IntersectWallEnds(BaseWall w1, BaseWall w2, Vector2 point,
            IntersectionLocation loc1, IntersectionLocation loc2)
        {
            int line1 = -1;
            int line2 = -1;
            int otherLine1 = -1;
            int otherLine2 = -1;
            int corner1 = -1;
            int corner2 = -1;
            int otherCorner1 = -1;
            int otherCorner2 = -1;

            // Index table per end. corner and line name a corner and the face it lies on;
            // otherCorner and otherLine name the other face. A face runs from corner line to
            // corner line+1.
            if (loc1 == IntersectionLocation.Beginning)
            {
                corner1 = 0;
                line1 = 0;
                otherCorner1 = 3;
                otherLine1 = 2;
            }
            if (loc1 == IntersectionLocation.End)
            {
                corner1 = 2;
                line1 = 2;
                otherCorner1 = 1;
                otherLine1 = 0;
            }
            // Example: w1 End with w2 Beginning pairs w1 corner 2 and w2 corner 3, both on a 2 to
            // 3 face, then w1 corner 1 and w2 corner 0 on the 0 to 1 faces.
            if (loc2 == IntersectionLocation.Beginning)
            {
                corner2 = 3;
                line2 = 2;
                otherCorner2 = 0;
                otherLine2 = 0;
            }
            if (loc2 == IntersectionLocation.End)
            {
                corner2 = 1;
                line2 = 0;
                otherCorner2 = 2;
                otherLine2 = 2;
            }

            // Between or None at either end leaves an index at -1, and nothing is done.
            if (corner1 < 0 || corner2 < 0 || line1 < 0 || line2 < 0)
                return;
            // The target corners must exist in both outlines before they are written.
            if (corner1 >= w1.InnerPoly.PointCount || otherCorner1 >= w1.InnerPoly.PointCount)
                return;
            if (corner2 >= w2.InnerPoly.PointCount || otherCorner2 >= w2.InnerPoly.PointCount)
                return;

            // 같은 방향으로 이어지는 벽체
            if (w1.Direction.NearEqual(w2.Direction, tolerance))
            {
                // Walls pointing the same way within 1e-2 have parallel faces, so their end lines
                // cannot be intersected; when the faces line up end to start, the ends are glued
                // instead.
                if (loc1 == IntersectionLocation.End && loc2 == IntersectionLocation.Beginning)
                {
                    if (w1.TopViewEdgesIntersected[1].NearEqual(w2.TopViewEdgesIntersected[0]))
                    {
                        // The 0 to 1 faces meet at the shared corner. The width is rebuilt with
                        // the left perpendicular, Perpendiculared, while the branch below, where
                        // the other faces meet, uses PerpendicularedRight.
                        AlignWallEnd(w1, w2, 1, 0, 2, 3, new Vector2(w1.Direction).Perpendiculared());
                        w1.intersectionHandledEnd = true;
                        w2.intersectionHandledBeginning = true;
                        return;
                    }
                    if (w1.TopViewEdgesIntersected[2].NearEqual(w2.TopViewEdgesIntersected[3]))
                    {
                        AlignWallEnd(w1, w2, 2, 3, 1, 0, new Vector2(w1.Direction).PerpendicularedRight());
                        w1.intersectionHandledEnd = true;
                        w2.intersectionHandledBeginning = true;
                        return;
                    }
                }

                if (loc1 == IntersectionLocation.Beginning && loc2 == IntersectionLocation.End)
                {
                    if (w1.TopViewEdgesIntersected[0].NearEqual(w2.TopViewEdgesIntersected[1]))
                    {
                        AlignWallEnd(w1, w2, 0, 1, 3, 2, new Vector2(w1.Direction).Perpendiculared());
                        w1.intersectionHandledBeginning = true;
                        w2.intersectionHandledEnd = true;
                        return;
                    }
                    if (w1.TopViewEdgesIntersected[3].NearEqual(w2.TopViewEdgesIntersected[2]))
                    {
                        AlignWallEnd(w1, w2, 3, 2, 0, 1, new Vector2(w1.Direction).PerpendicularedRight());
                        w1.intersectionHandledBeginning = true;
                        w2.intersectionHandledEnd = true;
                        return;
                    }
                }
            }

            // 마주보는 방향으로 이어지는 벽체
            if (w1.Direction.NearEqual(w2.Direction.Inverted(), tolerance))
            {
                // Walls pointing opposite ways meet start to start or end to end, and a face of
                // one continues a face of the other.
                if (loc1 == IntersectionLocation.Beginning && loc2 == IntersectionLocation.Beginning)
                {
                    bool overlapped = false;
                    // Overlapped means w2's corner 3 and w1's corner 0 both lie between w2's
                    // corner 2 and w1's corner 1, so the two ends overlap along that face line
                    // instead of only touching.
                    if (w2.TopViewEdgesIntersected[3].OnLineSegment(w2.TopViewEdgesIntersected[2], w1.TopViewEdgesIntersected[1])
                        && w1.TopViewEdgesIntersected[0].OnLineSegment(w2.TopViewEdgesIntersected[2], w1.TopViewEdgesIntersected[1]))
                        overlapped = true;

                    if (overlapped || w1.TopViewEdgesIntersected[0].NearEqual(w2.TopViewEdgesIntersected[3]))
                    {
                        AlignWallEnd(w1, w2, 0, 3, 3, 0, new Vector2(w1.Direction).Perpendiculared());
                        w1.intersectionHandledBeginning = true;
                        w2.intersectionHandledBeginning = true;
                        return;
                    }

                    overlapped = false;
                    if (w1.TopViewEdgesIntersected[3].OnLineSegment(w1.TopViewEdgesIntersected[2], w2.TopViewEdgesIntersected[1])
                        && w2.TopViewEdgesIntersected[0].OnLineSegment(w1.TopViewEdgesIntersected[2], w2.TopViewEdgesIntersected[1]))
                        overlapped = true;

                    if (overlapped || w1.TopViewEdgesIntersected[3].NearEqual(w2.TopViewEdgesIntersected[0]))
                    {
                        AlignWallEnd(w1, w2, 3, 0, 0, 3, new Vector2(w1.Direction).PerpendicularedRight());
                        w1.intersectionHandledBeginning = true;
                        w2.intersectionHandledBeginning = true;
                        return;
                    }
                }

                // End-to-end mirror of the start-to-start case, on corners 1 and 2.
                if (loc1 == IntersectionLocation.End && loc2 == IntersectionLocation.End)
                {
                    bool overlapped = false;
                    if (w1.TopViewEdgesIntersected[1].OnLineSegment(w1.TopViewEdgesIntersected[0], w2.TopViewEdgesIntersected[3])
                        && w2.TopViewEdgesIntersected[2].OnLineSegment(w1.TopViewEdgesIntersected[0], w2.TopViewEdgesIntersected[3]))
                        overlapped = true;

                    if (overlapped || w1.TopViewEdgesIntersected[1].NearEqual(w2.TopViewEdgesIntersected[2]))
                    {
                        AlignWallEnd(w1, w2, 1, 2, 2, 1, new Vector2(w1.Direction).Perpendiculared());
                        w1.intersectionHandledEnd = true;
                        w2.intersectionHandledEnd = true;
                        return;
                    }

                    overlapped = false;
                    if (w2.TopViewEdgesIntersected[1].OnLineSegment(w2.TopViewEdgesIntersected[0], w1.TopViewEdgesIntersected[3])
                        && w1.TopViewEdgesIntersected[2].OnLineSegment(w2.TopViewEdgesIntersected[0], w1.TopViewEdgesIntersected[3]))
                        overlapped = true;

                    if (overlapped || w1.TopViewEdgesIntersected[2].NearEqual(w2.TopViewEdgesIntersected[1]))
                    {
                        AlignWallEnd(w1, w2, 2, 1, 1, 2, new Vector2(w1.Direction).PerpendicularedRight());
                        w1.intersectionHandledEnd = true;
                        w2.intersectionHandledEnd = true;
                        return;
                    }
                }
            }

            // General case for walls meeting at an angle, also reached when no in-line test
            // matched.
            bool done = false;
            Intersection2.LineIntersectionResult res = Intersection2.IntersectionTwoLines(
                w1.TopViewEdgesIntersected[line1], w1.TopViewEdgesIntersected[line1 + 1],
                w2.TopViewEdgesIntersected[line2], w2.TopViewEdgesIntersected[line2 + 1]);
            // A hit reported as Parallel or Collinear gives no single corner, so it is treated as
            // a miss.
            if (res.Hit
                && res.Type != Intersection2.LineIntersectionType.Parallel
                && res.Type != Intersection2.LineIntersectionType.Collinear)
            {
                // Both walls take the same point, closing the joint on this face; the other face
                // is then intersected for the remaining corners.
                w1.InnerPoly.Points[corner1].CopyValuesFrom(res.IntersectionPoint);
                w2.InnerPoly.Points[corner2].CopyValuesFrom(res.IntersectionPoint);

                Intersection2.LineIntersectionResult res2 = Intersection2.IntersectionTwoLines(
                    w1.TopViewEdgesIntersected[otherLine1], w1.TopViewEdgesIntersected[otherLine1 + 1],
                    w2.TopViewEdgesIntersected[otherLine2], w2.TopViewEdgesIntersected[otherLine2 + 1]);
                if (res2.Hit)
                {
                    w1.InnerPoly.Points[otherCorner1].CopyValuesFrom(res2.IntersectionPoint);
                    w2.InnerPoly.Points[otherCorner2].CopyValuesFrom(res2.IntersectionPoint);
                    done = true;
                }
            }
            else
            {
                // If the first faces give no usable point, the other faces are tried first and the
                // first faces retried after them.
                res = Intersection2.IntersectionTwoLines(
                    w1.TopViewEdgesIntersected[otherLine1], w1.TopViewEdgesIntersected[otherLine1 + 1],
                    w2.TopViewEdgesIntersected[otherLine2], w2.TopViewEdgesIntersected[otherLine2 + 1]);
                if (res.Hit
                    && res.Type != Intersection2.LineIntersectionType.Parallel
                    && res.Type != Intersection2.LineIntersectionType.Collinear)
                {
                    w1.InnerPoly.Points[otherCorner1].CopyValuesFrom(res.IntersectionPoint);
                    w2.InnerPoly.Points[otherCorner2].CopyValuesFrom(res.IntersectionPoint);

                    Intersection2.LineIntersectionResult res2 = Intersection2.IntersectionTwoLines(
                        w1.TopViewEdgesIntersected[line1], w1.TopViewEdgesIntersected[line1 + 1],
                        w2.TopViewEdgesIntersected[line2], w2.TopViewEdgesIntersected[line2 + 1]);
                    if (res2.Hit)
                    {
                        w1.InnerPoly.Points[corner1].CopyValuesFrom(res2.IntersectionPoint);
                        w2.InnerPoly.Points[corner2].CopyValuesFrom(res2.IntersectionPoint);
                        done = true;
                    }
                }
            }

            // Flags are set only when both corners were found. On a partial result, one corner may
            // already have moved while both ends stay unhandled.
            if (done == true)
            {
                if (loc1 == IntersectionLocation.Beginning)
                    w1.intersectionHandledBeginning = true;
                if (loc1 == IntersectionLocation.End)
                    w1.intersectionHandledEnd = true;
                if (loc2 == IntersectionLocation.Beginning)
                    w2.intersectionHandledBeginning = true;
                if (loc2 == IntersectionLocation.End)
                    w2.intersectionHandledEnd = true;
            }
        }

        /// <summary>
        /// Returns the first other wall whose record of wall is Beginning with its box corner 0 at
        /// point, or End with its box corner 2 at point; otherwise null.
        /// </summary>
        private static BaseWall FindWallAtPoint(BaseWall wall, BaseObjectCollList walls, Vector2 point)
        {
            foreach (IBaseObject baseObj in walls)
            {
                BaseWall w = (BaseWall)baseObj;
                if (object.ReferenceEquals(w, wall))
                    continue;

                IntersectionLocation loc = GetBoxIntersectionLocation(w, wall);
                if (loc == IntersectionLocation.Beginning && w.TopViewEdgesIntersected[0].NearEqual(point))
                    return w;
                if (loc == IntersectionLocation.End && w.TopViewEdgesIntersected[2].NearEqual(point))
                    return w;
            }

            return null;
        }

        /// <summary>
        /// The reference corner of an end: corner 3 for the beginning, corner 1 for the end. Any
        /// other location gives null.
        /// </summary>
        private static Vector2 GetEndPoint(BaseWall w, IntersectionLocation location)
        {
            switch (location)
            {
                case IntersectionLocation.Beginning:
                    return w.TopViewEdgesIntersected[3];
                case IntersectionLocation.End:
                    return w.TopViewEdgesIntersected[1];
                default:
                    return null;
            }
        }

        /// <summary>
        /// Joins baseWall's end to the wall fixed to that end, if one is set, and bypasses the type
        /// matching and handled checks of the pairwise loop. It returns true when the join ran, and
        /// every wall in the list then has its segments synced and edges rebuilt.
        /// </summary>
        private static bool IntersectFixedWall(BaseWall baseWall, BaseObjectCollList walls, IntersectionLocation location)
        {
            // A fixed join exists only at a wall's beginning or end.
            if (location == IntersectionLocation.Between)
                return false;

            // The wall must report a fixed intersection at this end, and the matching fixed wall
            // reference must be set.
            if (baseWall.HasFixedIntersection(location == IntersectionLocation.Beginning) == false)
                return false;

            Vector2 point = GetEndPoint(baseWall, location);
            BaseWall fixedWall = location == IntersectionLocation.Beginning
                ? baseWall.FixedIntersectedWallBeginning
                : baseWall.FixedIntersectedWallEnd;
            if (fixedWall == null)
                return false;

            // The fixed wall's location comes from its own records of baseWall. Without one, the
            // method returns false, and IntersectAtLocation falls back to pairwise matching.
            IntersectionLocation fixedLocation = IntersectionLocation.None;
            foreach (IntersectionWall s in fixedWall.intersectedWalls)
            {
                if (s.WallGuid == baseWall.ObjectGuid)
                {
                    fixedLocation = s.Location;
                    break;
                }
            }

            if (fixedLocation == IntersectionLocation.None)
                return false;

            IntersectWallEnds(baseWall, fixedWall, point, location, fixedLocation);
            // The rest of the junction is fitted around the newly joined pair.
            IntersectEach(baseWall, fixedWall, walls);

            foreach (IBaseObject baseObj in walls)
            {
                BaseWall w = (BaseWall)baseObj;
                SyncAdjacentSegments(w);
                w.BuildEdgesFromSegments(false);
            }

            return true;
        }

        /// <summary>
        /// Joins baseWall at one location with the walls recorded there. The fixed wall is tried
        /// first, then the first pair whose end types match and whose second end is still open,
        /// then a walk along the chain of walls ending at the same corner. The caller's list is
        /// reordered in place and gains baseWall at index 0.
        /// </summary>
        private static void IntersectAtLocation(BaseWall baseWall, BaseObjectCollList walls, IntersectionLocation location)
        {
            if (walls.Count < 1)
                return;

            // Walls that baseWall's end runs through need no geometry here; only the ends of those
            // walls recorded as touching baseWall are marked handled.
            if (location == IntersectionLocation.Between)
            {
                foreach (IBaseObject baseObj in walls)
                {
                    BaseWall w = (BaseWall)baseObj;
                    foreach (IntersectionWall s in w.intersectedWalls)
                    {
                        if (s.WallGuid != baseWall.ObjectGuid)
                            continue;

                        if (s.Location == IntersectionLocation.Beginning)
                            w.intersectionHandledBeginning = true;
                        if (s.Location == IntersectionLocation.End)
                            w.intersectionHandledEnd = true;
                    }
                }
                return;
            }

            // The first neighbour with baseWall's thickness is moved to the front, so the pairwise
            // loop tries it before the others.
            BaseWall sameThickness = null;
            for (int i = 0; i < walls.Count; ++i)
            {
                BaseWall w = (BaseWall)walls[i];
                if (Util.NearEqual(w.Thickness, baseWall.Thickness))
                {
                    sameThickness = w;
                    break;
                }
            }

            if (sameThickness != null)
            {
                walls.Remove(sameThickness);
                walls.Insert(0, sameThickness);
            }

            // Final order: baseWall, then the same-thickness neighbour, then the rest. Example:
            // baseWall 200 with neighbours A 100 and B 200 gives baseWall, B, A.
            walls.Insert(0, baseWall);

            // A fixed join, when present, skips the pairwise loop below.
            bool handled = IntersectFixedWall(baseWall, walls, location);

            // Tries ordered pairs in list order, so baseWall with the same-thickness neighbour
            // comes first; the first accepted pair ends the search.
            foreach (IBaseObject baseObj1 in walls)
            {
                BaseWall w1 = (BaseWall)baseObj1;
                if (handled == true)
                    break;

                foreach (IBaseObject baseObj2 in walls)
                {
                    BaseWall w2 = (BaseWall)baseObj2;
                    if (object.ReferenceEquals(w1, w2))
                        continue;

                    // Each wall's location is read from its own records of the other, and its type
                    // is taken at that end.
                    IntersectionLocation loc1 = GetBoxIntersectionLocation(w1, w2);
                    IntersectionLocation loc2 = GetBoxIntersectionLocation(w2, w1);
                    BuildingWallType wallType1 = GetWallType(w1, loc1 == IntersectionLocation.Beginning);
                    BuildingWallType wallType2 = GetWallType(w2, loc2 == IntersectionLocation.Beginning);

                    // Only w2's flag is checked; a pair is skipped when w2's end there is already
                    // joined.
                    bool notHandled = true;
                    if (loc2 == IntersectionLocation.Beginning && w2.intersectionHandledBeginning == true)
                        notHandled = false;
                    if (loc2 == IntersectionLocation.End && w2.intersectionHandledEnd == true)
                        notHandled = false;

                    if (notHandled == true && MatchWallType(wallType1, wallType2) == true)
                    {
                        Vector2 point = GetEndPoint(w1, loc1);
                        IntersectWallEnds(w1, w2, point, loc1, loc2);
                        // handled becomes true as soon as a pair is accepted, even if
                        // IntersectWallEnds finds no corners.
                        handled = true;
                        IntersectEach(w1, w2, walls);

                        // Every wall in the junction has its face segments synced and edges
                        // rebuilt from the new outlines.
                        foreach (IBaseObject baseObj in walls)
                        {
                            BaseWall w = (BaseWall)baseObj;
                            SyncAdjacentSegments(w);
                            w.BuildEdgesFromSegments(false);
                        }
                        // The inner loop stops here, and the outer loop stops on its next check of
                        // handled.
                        break;
                    }
                }
            }

            // Fallback when no fixed wall or type match applied: follow walls whose end sits at
            // the current reference corner.
            if (handled == false)
            {
                BaseWall current = baseWall;
                IntersectionLocation currentLocation = location;
                Vector2 point = GetEndPoint(current, currentLocation);

                while (true)
                {
                    BaseWall next = FindWallAtPoint(current, walls, point);
                    // The walk stops when no wall sits at the point, or when it comes back around
                    // to baseWall.
                    if (next == null || object.ReferenceEquals(next, baseWall))
                        break;

                    IntersectionLocation nextLocation = GetBoxIntersectionLocation(next, current);

                    bool notHandled = true;
                    if (nextLocation == IntersectionLocation.Beginning && next.intersectionHandledBeginning == true)
                        notHandled = false;
                    if (nextLocation == IntersectionLocation.End && next.intersectionHandledEnd == true)
                        notHandled = false;

                    // The first wall in the chain whose end is still open is joined to the one
                    // before it, and the method returns without syncing segments itself.
                    if (notHandled == true)
                    {
                        IntersectWallEnds(current, next, point, currentLocation, nextLocation);
                        IntersectEach(current, next, walls);
                        return;
                    }

                    // A wall whose end is already joined is stepped over, and the walk continues
                    // from its own reference corner.
                    current = next;
                    point = GetEndPoint(current, nextLocation);
                    currentLocation = nextLocation;
                }
            }
        }

        /// <summary>
        /// 벽체 면 세그먼트의 양 끝을 이웃 벽체 세그먼트와 맞춰줌
        /// </summary>
        private static void SyncAdjacentSegments(BaseWall w)
        {
            // Pushes w's outline corners out to the neighbouring segments at both ends of each
            // face. Side 0 runs from point 0 to point 1 and side 2 from point 2 to point 3, so
            // each face's first segment is tied to its start corner and its last segment to its
            // end corner. Outlines with fewer than four points are left alone.
            if (w.InnerPoly.PointCount < 4)
                return;

            // Faces without segments are skipped.
            if (w.WallSides[0].Segments != null && w.WallSides[0].Segments.Count > 0)
            {
                SyncPreviousSegment(w.WallSides[0].Segments[0], w.InnerPoly.Points[0]);
                SyncNextSegment(w.WallSides[0].Segments[w.WallSides[0].Segments.Count - 1], w.InnerPoly.Points[1]);
            }

            if (w.WallSides[2].Segments != null && w.WallSides[2].Segments.Count > 0)
            {
                SyncPreviousSegment(w.WallSides[2].Segments[0], w.InnerPoly.Points[2]);
                SyncNextSegment(w.WallSides[2].Segments[w.WallSides[2].Segments.Count - 1], w.InnerPoly.Points[3]);
            }
        }

        /// <summary>
        /// Moves the shared endpoint of segment and its predecessor, which may belong to another
        /// wall, onto corner, and rebuilds the owner's edges.
        /// </summary>
        private static void SyncPreviousSegment(WallSegment segment, Vector2 corner)
        {
            WallSegment previous = segment.Previous;
            if (previous == null)
                return;

            BaseWall owner = previous.WallSide.Owner;
            Vector2 dir = segment.p2.SubtractNormalized(segment.p1);
            Vector2 previousDir = previous.p2.SubtractNormalized(previous.p1);
            // Only segments that run in line, in the same or opposite direction, are joined;
            // segments meeting at an angle keep their own endpoints.
            if (dir.NearEqual(previousDir) == false && dir.NearEqual(previousDir.Inverted()) == false)
                return;

            // The predecessor ends at its owner's point 1 on a right face and point 3 on a left
            // face.
            int index = 1;
            if (previous.WallSide.Location == WallFaceLocation.Left)
                index = 3;

            // Nothing moves when the segment already starts at corner, or when the predecessor
            // already ends on its owner's own corner, so a neighbour's finished corner is not
            // pulled away.
            if (owner.InnerPoly.PointCount > index
                && segment.p1.NearEqual(corner, tolerance) == false
                && previous.p2.NearEqual(owner.InnerPoly.Points[index], tolerance) == false)
            {
                segment.p1.CopyValuesFrom(corner);
                previous.p2.CopyValuesFrom(corner);
                // The neighbour's edges are rebuilt at once because its segment changed; w's own
                // edges are rebuilt by the caller.
                owner.BuildEdgesFromSegments(false);
            }
        }

        /// <summary>
        /// Mirror of SyncPreviousSegment for the segment after this face's last one.
        /// </summary>
        private static void SyncNextSegment(WallSegment segment, Vector2 corner)
        {
            WallSegment next = segment.Next;
            if (next == null)
                return;

            BaseWall owner = next.WallSide.Owner;
            Vector2 dir = segment.p2.SubtractNormalized(segment.p1);
            Vector2 nextDir = next.p2.SubtractNormalized(next.p1);
            if (dir.NearEqual(nextDir) == false && dir.NearEqual(nextDir.Inverted()) == false)
                return;

            // The following segment starts at its owner's point 0 on a right face and point 2 on a
            // left face.
            int index = 0;
            if (next.WallSide.Location == WallFaceLocation.Left)
                index = 2;

            if (owner.InnerPoly.PointCount > index
                && segment.p2.NearEqual(corner, tolerance) == false
                && next.p1.NearEqual(owner.InnerPoly.Points[index], tolerance) == false)
            {
                segment.p2.CopyValuesFrom(corner);
                next.p1.CopyValuesFrom(corner);
                owner.BuildEdgesFromSegments(false);
            }
        }

        #endregion

        #region Public

        /// <summary>
        /// With two or more walls on the foil, resets every wall's outline to its box corners, with
        /// w moved to the head of the list; no joining is done here.
        /// </summary>
        public static void AddOneWall(
            BaseWall w, BFoil foil, bool breakNewWall,
            bool updateWalls, bool updateViewMan,
            BaseObjectCollList affectedWalls
            )
        {
            BaseObjectCollList all = GetAllWalls(foil);
            // Fewer than two walls leave nothing to join.
            if (all.Count <= 1)
                return;

            all.Remove(w);
            all.Insert(0, w);

            // Each outline is overwritten by the intersected box corners, discarding any earlier
            // reshaping.
            foreach (IBaseObject baseObj in all)
            {
                BaseWall wall = (BaseWall)baseObj;
                wall.InnerPoly.CopyValuesFrom(wall.TopViewEdgesIntersected);
            }
        }

        /// <summary>
        /// Re-joins every wall on the foil through IntersectAll(foil, affectedWalls), which does
        /// nothing when affectedWalls is null.
        /// </summary>
        public static void RemoveOneWall(
            BaseWall w, BFoil foil,
            bool updateWalls, bool updateViewMan,
            BaseObjectCollList affectedWalls
            )
        {
            IntersectAll(foil, affectedWalls);
        }

        /// <summary>
        /// Runs the end-by-end join (IntersectWallEnd) for every wall on the foil, in list order,
        /// once GetAllWalls has cleared all flags.
        /// </summary>
        public static void UpdateOneWall(
           BaseWall w, BFoil foil,
           bool updateWalls, bool updateViewMan,
           BaseObjectCollList affectedWalls
           )
        {
            BaseObjectCollList all = GetAllWalls(foil);
            if (all.Count <= 1)
                return;

            // Ends marked while visiting an earlier wall are skipped when their own wall is
            // reached.
            foreach (IBaseObject baseObj in all)
            {
                BaseWall wall = (BaseWall)baseObj;
                IntersectAll(wall, affectedWalls, foil);
            }
        }

        /// <summary>
        /// Full pass over the foil. For every wall with recorded neighbours, it joins the beginning
        /// and end junctions and marks pass-through walls. It then cleans the outlines, adds any
        /// wall whose outline differs from its snapshot to affectedWalls, and finally syncs and
        /// rebuilds every affected wall.
        /// </summary>
        public static void IntersectAll(BFoil foil, BaseObjectCollList affectedWalls)
        {
            if (foil == null)
                return;

            // Runs only when the caller passes a collection to receive the changed walls.
            if (affectedWalls == null)
                return;

            try
            {
                // Collects the walls and clears every handled flag, so all ends start unjoined.
                BaseObjectCollList all = GetAllWalls(foil);
                if (all.Count <= 1)
                    return;

                foreach (IBaseObject baseObj in all)
                {
                    BaseWall baseWall = (BaseWall)baseObj;
                    baseWall.intersectionHandledBeginning = false;
                    baseWall.intersectionHandledEnd = false;
                }

                foreach (IBaseObject baseObj in all)
                {
                    BaseWall baseWall = (BaseWall)baseObj;
                    // A wall with no recorded neighbours is skipped, though its outline can still
                    // change while a neighbour is processed.
                    if (baseWall.intersectedWalls.Count == 0)
                        continue;

                    // Snapshot taken before this wall's junctions are processed, for the change
                    // test below.
                    Poly2 backup = new Poly2(baseWall.InnerPoly);

                    BaseObjectCollList walls = new BaseObjectCollList();
                    BaseObjectCollList intersectBeginning = new BaseObjectCollList();
                    BaseObjectCollList intersectEnd = new BaseObjectCollList();
                    BaseObjectCollList intersectBetween = new BaseObjectCollList();
                    // walls and backupPolys grow together, so index i pairs each neighbour with
                    // its own snapshot; IntersectAtLocation reorders only the per-location lists.
                    Poly2List backupPolys = new Poly2List();

                    // Neighbours are resolved through the foil's Document by guid.
                    foreach (IntersectionWall s in baseWall.intersectedWalls)
                    {
                        BaseWall baseWall2 = ((BaseObject)foil).Document.FindBaseObjectByGuid(s.WallGuid) as BaseWall;
                        if (baseWall2 == null)
                            continue;
                        // Missing objects and DivideRoomWall instances are left out of every list.
                        if (baseWall2 is DivideRoomWall)
                            continue;

                        walls.Add(baseWall2);
                        backupPolys.Add(new Poly2(baseWall2.InnerPoly));

                        // Each neighbour is bucketed by where it meets this wall; a location other
                        // than the three listed puts it in no bucket.
                        switch (s.Location)
                        {
                            case IntersectionLocation.Beginning:
                                AddWallToAffectedCollection(baseWall2, intersectBeginning);
                                break;

                            case IntersectionLocation.End:
                                AddWallToAffectedCollection(baseWall2, intersectEnd);
                                break;

                            case IntersectionLocation.Between:
                                AddWallToAffectedCollection(baseWall2, intersectBetween);
                                break;
                        }
                    }

                    // An end may already have been joined while an earlier wall was processed;
                    // then it is not joined again.
                    if (baseWall.intersectionHandledBeginning == false)
                        IntersectAtLocation(baseWall, intersectBeginning, IntersectionLocation.Beginning);

                    if (baseWall.intersectionHandledEnd == false)
                        IntersectAtLocation(baseWall, intersectEnd, IntersectionLocation.End);

                    // Pass-through neighbours are always handled; this only sets their end flags.
                    IntersectAtLocation(baseWall, intersectBetween, IntersectionLocation.Between);

                    // The outline is closed, and RemoveUnnecessaryPoints applies the shared 1e-2
                    // tolerance before the comparison.
                    baseWall.InnerPoly.Closed = true;
                    baseWall.InnerPoly.RemoveUnnecessaryPoints(tolerance);

                    // Only a real difference from the snapshot records the wall as affected.
                    if (baseWall.InnerPoly.AllPointsEqual(backup, true) == false)
                    {
                        AddWallToAffectedCollection(baseWall, affectedWalls);
                    }

                    for (int i = 0; i < walls.Count; ++i)
                    {
                        BaseWall bw = (BaseWall)walls[i];
                        // A neighbour outline that fails IsValid is replaced by the raw
                        // TopViewEdges, not the intersected box.
                        if (!bw.InnerPoly.IsValid)
                            bw.InnerPoly.CopyValuesFrom( bw.TopViewEdges );
                        bw.InnerPoly.Closed = true;
                        bw.InnerPoly.RemoveUnnecessaryPoints(tolerance);
                        // A neighbour is compared with its own snapshot taken during this wall's
                        // processing, so changes made during earlier walls' processing are not
                        // counted again.
                        if (bw.InnerPoly.AllPointsEqual(backupPolys[i], true) == false)
                        {
                            AddWallToAffectedCollection(bw, affectedWalls);
                        }
                    }
                }

                // Runs once after all walls are processed, so each affected wall's segments are
                // synced against final neighbour outlines.
                foreach (IBaseObject baseObj in affectedWalls)
                {
                    BaseWall w = (BaseWall)baseObj;

                    SyncAdjacentSegments(w);
                    w.BuildEdgesFromSegments(false);
                }
            }
            catch (Exception ex)
            {
                // Any exception is logged and swallowed; outlines already changed keep their
                // changes, and the final sync is skipped if the throw came before it.
                Torvolio.PrilaZo.Logging.Log(null, ex);
            }
        }

        /// <summary>
        /// Entry point for a newly placed wall. It returns when the wall is null or has no recorded
        /// neighbours; otherwise it reprocesses every wall on the foil, not only the new one.
        /// </summary>
        public static void IntersectAll(BaseWall newWall, BFoil foil, BaseObjectCollList affectedWalls)
        {
            if (newWall == null)
                return;

            if (newWall.intersectedWalls.Count == 0)
                return;

            IntersectAll(foil, affectedWalls);
        }

        #endregion
    }
}
