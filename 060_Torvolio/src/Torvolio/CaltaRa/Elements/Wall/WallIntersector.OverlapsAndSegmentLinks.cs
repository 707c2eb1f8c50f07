/*
 * Tracks how walls in a plan meet. It records which walls touch which and at what location, links
 * the face segments of neighbouring walls into chains, moves segment ends onto shared corner
 * points, and drops segments that lie inside other walls. The shared state is each wall's
 * intersectedWalls records, each face's Segments list (WallSides indexed 0 to 3), the segments'
 * Next and Previous links, and their p1 and p2 points, which are changed in place with
 * CopyValuesFrom. GetFirstWallSegment only reads a face; GetNextWallSegment first gives an empty
 * face one segment spanning its two corners of TopViewEdgesIntersected. Removal happens in two
 * steps: tests set Divided, then CleanSegmentCollection deletes the flagged segments and re-sorts
 * the list.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using Torvolio.CaltaRa.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo.Collections;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Elements.Wall
{
    /// <summary>
    /// BaseWall의 교차관계를 설정하는 객체
    /// </summary>
    public sealed partial class WallIntersector
    {
        /// <summary>
        /// Walks outward from wall1 through chains of walls that meet end to end. For each record
        /// of wall1 at a non-Between location, it finds wall2 and the location wall2 reports
        /// against wall1. It then follows wall2's records at that same location to each wall3 that
        /// is not wall1 and not a DivideRoomWall. Each such wall3 is added to wallList once and
        /// explored recursively, and wall1 later gets a record for wall3 at the original location.
        /// Example: A holds B at L, B against A is X, B holds C at X, and C against B is not
        /// Between, so A gains C at L.
        /// </summary>
        private static void IdentifyWallOverlappingSituation(
            BaseWall wall1, BaseObjectCollList wallList, ArrayList otherLocationList)
        {
            // omitList and w1LocationList are parallel: entry i pairs a reached wall3 with the
            // location wall1 held for the wall2 that led to it. A wall3 reached through several
            // wall2 records appears once per path.
            BaseObjectCollList omitList = new BaseObjectCollList();
            ArrayList w1LocationList = new ArrayList();

            // Iterates a snapshot so that additions to intersectedWalls made during the walk,
            // including those from the recursive calls, cannot disturb the enumeration.
            foreach (IntersectionWall iw in new ArrayList(wall1.intersectedWalls))
            {
                // Between records mark walls that do not meet at an end, so they cannot start a
                // chain.
                if (iw.Location == IntersectionLocation.Between) continue;

                BaseWall wall2 = wall1.Document.FindBaseObjectByGuid(
                    iw.WallGuid) as BaseWall;
                if (wall2 == null) continue;

                IntersectionLocation wall2toW1Location = GetIntersectionLocation(
                    wall2, wall1);
                // Only a wall2 whose own view of wall1 is an end location (not Between) is
                // followed further.
                if (wall2toW1Location == IntersectionLocation.Between) continue;

                foreach (IntersectionWall iw2 in new ArrayList(wall2.intersectedWalls))
                {
                    // W1에 대하여 wall2가 왼쪽 인지, 오른쪽 인지 찾는다.
                    if (iw2.Location != wall2toW1Location) continue;
                    // Skips the record that points straight back to wall1, so the walk does not
                    // treat wall1 as its own third wall.
                    if (iw2.WallGuid == wall1.ObjectGuid) continue;

                    BaseWall wall3 = wall1.Document.FindBaseObjectByGuid(
                        iw2.WallGuid) as BaseWall;
                    if (wall3 == null || wall3 is DivideRoomWall) continue;

                    IntersectionLocation wall3toWall2Location =
                        GetIntersectionLocation(wall3, wall2);
                    if (wall3toWall2Location == IntersectionLocation.Between) continue;

                    // Both lists grow together; the registration on wall1 waits until the loops
                    // finish so wall1's records are not changed while they are being used for the
                    // walk.
                    omitList.Add(wall3);
                    w1LocationList.Add(iw.Location);

                    // The Contains test stops the recursion. A wall already collected is never
                    // explored again, so cycles among walls end, although its link to wall1 is
                    // still recorded above.
                    if (!wallList.Contains(wall3))
                    {
                        wallList.Add(wall3);
                        // otherLocationList is optional; when given, it grows in step with
                        // wallList and holds each newly collected wall's location against the wall
                        // that led to it.
                        if (otherLocationList != null) otherLocationList.Add(wall3toWall2Location);
                        IdentifyWallOverlappingSituation(wall3, wallList, otherLocationList);
                    }
                }
            }

            // Replays the parallel lists, so wall1 gets one record per path found, even for the
            // same wall3.
            for (int i = 0; i < omitList.Count; i++)
            {
                BaseWall omitWall = (BaseWall)omitList[i];
                IntersectionLocation omitLocation = (IntersectionLocation)w1LocationList[i];
                wall1.AddToIntersectedWalls(omitWall, omitLocation);
            }
        }

        /// <summary>
        /// Keeps the list free of duplicates; a wall already present is left where it is.
        /// </summary>
        private static void AddWallToBaseObjectCollList(BaseWall wall, BaseObjectCollList collList)
        {
            if (collList.Contains(wall)) return;

            collList.Add(wall);
        }

        /// <summary>
        /// Sets only seg1.Next and seg2.Previous. Whatever seg1 pointed to before, or whatever
        /// pointed to seg2, keeps its own stale link. A null on either side leaves both segments
        /// untouched.
        /// </summary>
        private static void DoubleLinkWallSegments(WallSegment seg1, WallSegment seg2)
        {
            if (seg1 == null || seg2 == null) return;

            seg1.Next = seg2;
            seg2.Previous = seg1;
        }

        /// <summary>
        /// Moves the end of first and the start of second onto point (values are copied, the
        /// point objects stay the segments' own) and links first to second. Nothing changes if
        /// either segment is null.
        /// </summary>
        private static void SetNextPrev(WallSegment first, WallSegment second, Vector2 point)
        {
            if (first == null || second == null) return;

            // Both ends take the same coordinates before linking, so the chain has no gap at the
            // joint.
            first.p2.CopyValuesFrom(point);
            second.p1.CopyValuesFrom(point);
            WallIntersector.DoubleLinkWallSegments(first, second);
        }

        // The joint cases call the segment helpers under these names as well.
        private static double dlz { get { return INTERSECT_TOLERANCE; } }
        /// <summary>
        /// dml, GetWallSide and GetSegment only read a face and return null when it has no
        /// segments; GetSegment defaults to the first segment.
        /// </summary>
        private static WallSegment dml(BaseWall wall, int side, bool begin) { return GetFirstWallSegment(wall, side, begin); }
        private static WallSegment GetWallSide(BaseWall wall, int side, bool isBegin) { return GetFirstWallSegment(wall, side, isBegin); }
        private static WallSegment GetSegment(BaseWall wall, int side, bool begin = true) { return GetFirstWallSegment(wall, side, begin); }
        /// <summary>
        /// These forward to GetNextWallSegment, so an empty face first gets its corner-to-corner
        /// segment and the result is never null for a wall whose Segments list exists.
        /// </summary>
        private static WallSegment dmm(BaseWall wall, int side, bool begin) { return GetNextWallSegment(wall, side, begin); }
        private static WallSegment GetWallSegment(BaseWall wall, int side, bool begin) { return GetNextWallSegment(wall, side, begin); }
        private static WallSegment getSideSegment(BaseWall wall, int side, bool begin) { return GetNextWallSegment(wall, side, begin); }
        private static WallSegment GetSegmentAtBeginning(BaseWall wall, int side, bool begin) { return GetNextWallSegment(wall, side, begin); }
        private static WallSegment getMatchingSegment(BaseWall wall, int side, bool begin) { return GetNextWallSegment(wall, side, begin); }
        private static bool WallHasSideSegments(BaseWall wall, int side) { return HasWallSegments(wall, side); }
        private static void AddWallToList(BaseWall wall, BaseObjectCollList collList) { AddWallToBaseObjectCollList(wall, collList); }
        private static void dme(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void dmp(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        /// <summary>
        /// The overloads that take a point move the joint as well as linking; the two-segment forms
        /// only link.
        /// </summary>
        private static void dmp(WallSegment seg1, WallSegment seg2, Vector2 point) { SetNextPrev(seg1, seg2, point); }
        private static void Connect(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void Join(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void ConnectWallSegments(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void WallSegmentPrevNext(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void ConnectTwoSegments(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void linkSegments(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void addWallSegmentMatch(WallSegment seg1, WallSegment seg2) { DoubleLinkWallSegments(seg1, seg2); }
        private static void addWallSegmentMatch(WallSegment seg1, WallSegment seg2, Vector2 point) { SetNextPrev(seg1, seg2, point); }
        /// <summary>
        /// dmi and dmj map to InsertWallSegment2 and AdjustConnectionCornerExtraWall, whose begin
        /// flags pick the first or last segment of a face.
        /// </summary>
        private static WallSegment dmi(WallSegment src, bool begin) { return InsertWallSegment2(src, begin); }
        private static void dmj(WallSegment target, BaseWall wall, int side, bool begin) { AdjustConnectionCornerExtraWall(target, wall, side, begin); }
        private static void dmd(BaseWall wall, BaseObjectCollList collList) { AddWallToBaseObjectCollList(wall, collList); }
        private static void dmg(WallSegmentList segments) { CleanSegmentCollection(segments); }
        private static bool dmn(WallSegment first, WallSegment second, bool nonInter, ref Vector2 v) { return CalcNearWallApexPoint(first, second, nonInter, ref v); }
        private static bool dmw(BaseWall wall1, BaseWall wall2) { return HitSecKindOfWall(wall1, wall2); }
        private static void dny(BaseWall wall, IntersectionLocation location) { ReleaseWallEnd(wall, location); }
        private static IntersectionLocation dof(BaseWall wall, BaseWall other) { return GetIntersectionLocation(wall, other); }
        private static bool dpc(BaseWall wall, BaseWall other) { return WallsAreOverlapping(wall, other); }
        private static WallSegment dpe(BaseWall wall, int side, Vector2 p1, Vector2 p2) { return getMatchingSegment(wall, side, p1, p2); }
        private static WallSegment dpf(BaseWall wall, int side, Line2 line) { return getMatchingSegment(wall, side, line); }
        private static WallSegment dpf(BaseWall wall, int side, Line2 line, bool inside) { return getMatchingSegment(wall, side, line, inside); }
        private static bool dpj(BaseWall wall1, IntersectionLocation loc1, BaseWall wall2, IntersectionLocation loc2) { return SplitCrossingDividingWalls(wall1, loc1, wall2, loc2); }
        private static BaseWall dpo(BaseWall wall, IntersectionLocation loc, BaseObjectCollList walls, BaseObjectCollList visited, bool w) { return FindNextWallByAngle(wall, loc, walls, visited, w); }
        private static void dpq(WallSegment seg1, WallSegment seg2, IntersectionLocation loc1, IntersectionLocation loc2) { JoinSegmentsAtCorner(seg1, seg2, loc1, loc2); }
        /// <summary>
        /// dnf always passes false as the last argument of TwoWallsBetween.
        /// </summary>
        private static bool dnf(BaseWall wall, BaseWall other, bool atBeginning) { return TwoWallsBetween(wall, other, atBeginning, false); }
        private static IntersectionLocation doh(BaseWall wall, BaseWall other) { return GetEdgeLocation(wall, other); }

        /// <summary>
        /// Picks the segment that continues seg across walls. A candidate is any segment on the
        /// four faces of the candidate walls whose p1 meets seg.p2 (checkP1) or whose p2 meets
        /// seg.p1. A single candidate is returned as is. With more than one, a candidate from
        /// another wall that seg's wall records as intersecting is chosen: first one running in the
        /// same direction, then the one with the smallest angle at the joint, then the first such
        /// one. With no candidate, or none from an intersecting wall, the result is null.
        /// </summary>
        private static WallSegment FindNextWallSegment(
            WallSegment seg, BaseObjectCollList candidateList, bool checkP1)
        {
            WallSegmentList candidates = new WallSegmentList();
            BaseObjectCollList otherWallList = new BaseObjectCollList();
            
            // Resolves seg's wall's intersection records into wall objects. A guid that does not
            // resolve adds a null entry, which matches no candidate's owner.
            foreach (IntersectionWall otherIntersectionWall in seg.WallSide.Owner.intersectedWalls)
            {
                BaseWall otherIntersectionWall2 = seg.WallSide.Owner.Document.FindBaseObjectByGuid(
                    otherIntersectionWall.WallGuid) as BaseWall;
                otherWallList.Add(otherIntersectionWall2);
            }

            foreach (IBaseObject baseObject in candidateList)
            {
                BaseWall wall = (BaseWall)baseObject;
                for (int s = 0; s < 4; s++)
                {
                    for (int j = 0; j < wall.WallSides[s].Segments.Count; j++)
                    {
                        WallSegment osegment = wall.WallSides[s].Segments[j];
                        // seg itself is excluded, but other segments of seg's own wall may still
                        // become candidates here.
                        if (osegment == seg) continue;
                        if (checkP1)
                        {
                            if (osegment.p1.NearEqual(seg.p2))
                                candidates.Add(osegment);
                        }
                        else
                        {
                            if (osegment.p2.NearEqual(seg.p1))
                                candidates.Add(osegment);
                        }
                    }
                }
            }

            // A lone match wins even if it is on seg's own wall or on a wall not in the
            // intersection records; those filters apply only when there is a choice.
            if (candidates.Count == 1) return candidates[0];

            foreach (WallSegment osegment in candidates)
            {
                if (osegment.WallSide.Owner == seg.WallSide.Owner) continue;
                if (!otherWallList.Contains(osegment.WallSide.Owner)) continue;
                // Same-direction test: both normalized directions must be nearly equal. For
                // example, seg (0,0)-(5,0) and a candidate (5,0)-(9,0) both give (1,0), so the
                // candidate is a straight continuation.
                Vector2 v1 = osegment.p2.SubtractNormalized(osegment.p1);
                Vector2 w1 = seg.p2.SubtractNormalized(seg.p1);
                if (!v1.NearEqual(w1)) continue;
                return osegment;
            }

            // minAngle starts at 2π and the comparison is strict, so a candidate whose angle stays
            // at the 2π default is never picked here.
            double minAngle = Math.PI * 2.0;
            int minIndex = -1;
            for (int i = 0; i < candidates.Count; i++)
            {
                WallSegment wallSegment = candidates[i];
                if (wallSegment.WallSide.Owner == seg.WallSide.Owner) continue;
                if (!otherWallList.Contains(wallSegment.WallSide.Owner)) continue;

                double fangle = Math.PI * 2.0;
                // The angle is taken at the shared point, between the candidate's far end and
                // seg's other end. If both joint tests match, the second one's value is used.
                if (seg.p2.NearEqual(wallSegment.p1))
                {
                    fangle = Util.Abs(Vector2.AngleBetweenThreePoints(seg.p2, wallSegment.p2, seg.p1));
                }
                if (seg.p1.NearEqual(wallSegment.p2))
                {
                    fangle = Util.Abs(Vector2.AngleBetweenThreePoints(seg.p1, seg.p2, wallSegment.p1));
                }

                if (fangle < minAngle)
                {
                    minIndex = i;
                    minAngle = fangle;
                }
            }

            // Reached only when no candidate continues straight.
            if (minIndex >= 0) return candidates[minIndex];

            // Last resort: the first candidate from another intersecting wall, reached when none
            // had an angle below 2π.
            foreach (WallSegment osegment in candidates)
            {
                if (osegment.WallSide.Owner == seg.WallSide.Owner) continue;
                if (!otherWallList.Contains(osegment.WallSide.Owner)) continue;
                return osegment;
            }

            return null;
        }
        
        /// <summary>
        /// Builds Next chains starting from faces 0 and 2 of w. Candidates are every BaseWall in
        /// the foil, with w appended last. From each segment on the face, FindNextWallSegment is
        /// followed repeatedly and each step sets Next. A walk stops when no successor is found,
        /// when it returns to its starting segment (a closed loop), or when it reaches a segment
        /// already used by an earlier walk from the same face. Only Next is assigned here; Previous
        /// links are not touched.
        /// </summary>
        public static void SetNextSegments(BaseWall w, BFoil foil, BStory story)
        {
            BaseObjectCollList otherWallsList = new BaseObjectCollList();
            foreach (IBaseObject baseObject in foil.BaseObjectList)
            {
                BaseObject obj = (BaseObject)baseObject;

                if (!(obj is BaseWall)) continue;
                // Matches by guid, so w is excluded here and added once below.
                if (obj.ObjectGuid == w.ObjectGuid) continue;

                otherWallsList.Add(obj);
            }

            otherWallsList.Add(w);

            {
                BaseList<WallSegment> preSegList = new BaseList<WallSegment>();
                foreach (WallSegment seg1 in w.WallSides[0].Segments)
                {
                    WallSegment seg2 = seg1;
                    WallSegment lastSeg = FindNextWallSegment(seg2, otherWallsList, true);
                    while (!(lastSeg == null))
                    {
                        // preSegList is shared by all starting segments of the face. A segment
                        // already chained from an earlier start ends the current walk, so no
                        // segment gets two predecessors and no walk loops forever.
                        if (preSegList.ContainsReference(lastSeg)) break;

                        preSegList.Add(lastSeg);
                        seg2.Next = lastSeg;

                        // Closing the loop back to the start links the last segment to seg1 and
                        // stops.
                        if (object.ReferenceEquals(lastSeg, seg1)) break;

                        seg2 = lastSeg;
                        lastSeg = FindNextWallSegment(seg2, otherWallsList, true);
                    }
                }
                preSegList.Clear();
            }
            {
                BaseList<WallSegment> preSegList = new BaseList<WallSegment>();
                foreach (WallSegment seg1 in w.WallSides[2].Segments)
                {
                    WallSegment seg2 = seg1;
                    WallSegment lastSeg = FindNextWallSegment(seg2, otherWallsList, true);
                    while (!(lastSeg == null))
                    {
                        if (preSegList.ContainsReference(lastSeg)) break;

                        preSegList.Add(lastSeg);
                        seg2.Next = lastSeg;

                        if (object.ReferenceEquals(lastSeg, seg1)) break;

                        seg2 = lastSeg;
                        lastSeg = FindNextWallSegment(seg2, otherWallsList, true);
                    }
                }
                preSegList.Clear();
            }
        }

        /// <summary>
        /// Removes every segment flagged Divided. After each removal the scan restarts from index
        /// 0, so index shifts never skip an entry. The list is re-sorted with WallSegmentComparer
        /// only if something was removed, so an untouched list keeps its order. An empty list is
        /// left as is.
        /// </summary>
        private static void CleanSegmentCollection(WallSegmentList segments)
        {
            int idx = 0;
            bool isTouch = true;
            bool isModified = false;

            while (isTouch)
            {
                isTouch = false;
                for (int i = 0; i < segments.Count; i++)
                {
                    if (segments[i].Divided)
                    {
                        isTouch = true;
                        isModified = true;
                        idx = i;
                        break;
                    }
                }
                if (!isTouch) break;

                segments.RemoveAt(idx);
            }

            if (isModified) segments.Sort(new WallSegmentComparer());
        }

        /// <summary>
        /// False for a null wall, a null Segments list, or an empty one; callers use it to decide
        /// whether a face needs a default segment.
        /// </summary>
        private static bool HasWallSegments(BaseWall wall, int side)
        {
            if (wall == null) return false;

            if (wall.WallSides[side].Segments == null ||
                wall.WallSides[side].Segments.Count == 0) return false;

            return true;
        }

        /// <summary>
        /// Adds a new segment with src's face and end points, either at the front of the face
        /// (begin) or at the back. It takes over src's outer neighbour: after begin, src.Previous's
        /// Next points to the new segment, while src still lists that neighbour as Previous. A null
        /// neighbour leaves the new segment unlinked on that side. Returns null for a null src.
        /// </summary>
        private static WallSegment InsertWallSegment2(WallSegment src, bool begin)
        {
            if (src == null) return null;

            WallSegment seg = new WallSegment(src.WallSide, src.p1, src.p2);
            if (begin)
            {
                src.WallSide.Segments.Insert(0, seg);
                WallSegment prev = src.Previous;
                DoubleLinkWallSegments(prev, seg);
            }
            else
            {
                src.WallSide.Segments.Add(seg);
                WallSegment next = src.Next;
                DoubleLinkWallSegments(seg, next);
            }

            return seg;
        }

        /// <summary>
        /// Closes a corner between face 2 or face 0 of wall and the segment of another wall that
        /// adjoins the neighbouring face. For side 2 with begin, the Next of face 1's last segment
        /// is used: target.p2 moves to its p1 and target links to it. Without begin, the Previous
        /// of face 3's first segment is used: target.p1 moves to its p2 and that segment links to
        /// target. Side 0 uses face 3 and face 1 the same way. Any other side does nothing.
        /// </summary>
        private static void AdjustConnectionCornerExtraWall(
            WallSegment target, BaseWall wall, int side, bool begin)
        {
            if (side == 2)
            {
                if (begin)
                {
                    if (wall.WallSides[1].Segments.Count <= 0) return;

                    WallSegment otherSeg = wall.WallSides[1].Segments[
                        wall.WallSides[1].Segments.Count - 1].Next;
                    if (otherSeg == null) return;
                    // The neighbour must belong to another wall. A link that stays on the same
                    // wall is not an extra wall at this corner, so target is left unchanged.
                    if (object.ReferenceEquals(otherSeg.WallSide.Owner, wall)) return;

                    target.p2.CopyValuesFrom(otherSeg.p1);
                    // Linked list 에 대하여 이중연결.
                    DoubleLinkWallSegments(target, otherSeg);
                }
                else
                {
                    if (wall.WallSides[3].Segments.Count <= 0) return;

                    WallSegment otherSeg = wall.WallSides[3].Segments[0].Previous;
                    if (otherSeg == null) return;
                    if (object.ReferenceEquals(otherSeg.WallSide.Owner, wall)) return;

                    target.p1.CopyValuesFrom(otherSeg.p2);
                    // Linked list 에 대하여 이중연결.
                    DoubleLinkWallSegments(otherSeg, target);
                }
            }

            if (side == 0)
            {
                if (begin)
                {
                    if (wall.WallSides[3].Segments.Count <= 0) return;

                    WallSegment otherSeg = wall.WallSides[3].Segments[
                        wall.WallSides[3].Segments.Count - 1].Next;
                    if (otherSeg == null) return;
                    if (object.ReferenceEquals(otherSeg.WallSide.Owner, wall)) return;

                    target.p2.CopyValuesFrom(otherSeg.p1);
                    // Linked list 에 대하여 이중연결.
                    DoubleLinkWallSegments(target, otherSeg);
                }
                else
                {
                    if (wall.WallSides[1].Segments.Count <= 0) return;

                    WallSegment otherSeg = wall.WallSides[1].Segments[0].Previous;
                    if (otherSeg == null) return;
                    if (object.ReferenceEquals(otherSeg.WallSide.Owner, wall)) return;

                    target.p1.CopyValuesFrom(otherSeg.p2);
                    // Linked list 에 대하여 이중연결.
                    DoubleLinkWallSegments(otherSeg, target);
                }
            }
        }

        /// <summary>
        /// Builds one segment running from corner side to corner side+1 of TopViewEdgesIntersected,
        /// wrapping 3 back to 0. For example, side 3 spans corners 3 and 0. It is appended to the
        /// face without any links.
        /// </summary>
        private static void CreateOneWallSegment(BaseWall wall, int side, bool begin)
        {
            int nextSide = side + 1;
            if (nextSide >= 4) nextSide = 0;

            WallSegment seg = new WallSegment(
                wall.WallSides[side], 
                wall.TopViewEdgesIntersected[side], 
                wall.TopViewEdgesIntersected[nextSide]);

            wall.WallSides[side].Segments.Add(seg);
        }

        /// <summary>
        /// begin selects the first segment of the face, otherwise the last; null when the face has
        /// none.
        /// </summary>
        private static WallSegment GetFirstWallSegment(BaseWall wall, int side, bool begin)
        {
            if (!WallIntersector.HasWallSegments(wall, side)) return null;

            if (!begin)
                return wall.WallSides[side].Segments[wall.WallSides[side].Segments.Count - 1];
            else
                return wall.WallSides[side].Segments[0];
        }

        /// <summary>
        /// Guarantees the face has a segment before reading one, so for an empty face the first and
        /// last are the same corner-to-corner segment.
        /// </summary>
        private static WallSegment GetNextWallSegment(BaseWall wall, int side, bool begin)
        {
            if (!WallIntersector.HasWallSegments(wall, side))
                WallIntersector.CreateOneWallSegment(wall, side, begin);

            return WallIntersector.GetFirstWallSegment(wall, side, begin);
        }

        /// <summary>
        /// Finds the point where two segments would meet and writes it to v only on success. With
        /// nonInter false, parallel or opposite segments are checked first: the point collinear
        /// with second at the distance between first.p2 and second.p1 is accepted only if it lands
        /// on first.p2. Otherwise the lines are intersected. nonInter true accepts only a result of
        /// type Intersection, while nonInter false accepts any hit except that type. No hit, or
        /// type None, returns false and leaves v unchanged.
        /// </summary>
        private static bool CalcNearWallApexPoint(
            WallSegment first, WallSegment second, bool nonInter, ref Vector2 v)
        {
            if (!nonInter)
            {
                Vector2 v1 = first.p2.SubtractNormalized(first.p1);
                Vector2 v2 = second.p2.SubtractNormalized(second.p1);

                // Opposite directions count too: v1 (1,0) and v2 (-1,0) match through Inverted.
                if (v1.NearEqual(v2) || v1.NearEqual(v2.Inverted()))
                {
                    double distanceToP1 = first.p2.GetDistanceTo(second.p1);
                    Vector2 vv = second.CreateCollinearPoint(-distanceToP1);
                    if (vv.NearEqual(first.p2))
                    {
                        v = vv;
                        return true;
                    }
                }
            }

            Intersection2.LineIntersectionResult iResult = Intersection2.IntersectionTwoLines((Line2)first, (Line2)second);
            if (!iResult.Hit) return false;
            if (iResult.Type == Intersection2.LineIntersectionType.None) return false;
            if (nonInter)
            {
                if (iResult.Type != Intersection2.LineIntersectionType.Intersection)
                    return false;
            }
            else
            {
                if (iResult.Type == Intersection2.LineIntersectionType.Intersection)
                    return false;
            }

            v = iResult.IntersectionPoint;
            return true;
        }

        /// <summary>
        /// Checks that apex lies ahead of s1's start along s1 and behind s2's end along s2, so that
        /// stretching s1's end and s2's start to apex keeps both segments' directions. Example: s1
        /// (0,0)-(2,0), s2 (5,1)-(5,4), apex (5,0) gives v1 = u1 = (1,0) and v2 = u2 = (0,1), so
        /// the result is true. An apex at (-1,0) gives v1 = (-1,0), the inverse of u1, so the
        /// result is false.
        /// </summary>
        private static bool CheckWallSegmentsNormalDirection(
            BaseWall wall1, int side1, bool begin1,
            BaseWall wall2, int side2, bool begin2,
            Vector2 apex)
        {
            // An empty face gets its corner-to-corner segment before the test.
            WallSegment s1 = WallIntersector.GetFirstWallSegment(wall1, side1, begin1);
            if (s1 == null) s1 = WallIntersector.GetNextWallSegment(wall1, side1, begin1);

            WallSegment s2 = WallIntersector.GetFirstWallSegment(wall2, side2, begin2);
            if (s2 == null) s2 = WallIntersector.GetNextWallSegment(wall2, side2, begin2);

            // 몇몇 예외 사례일 경우 1개 혹은 2개가 null 이 될 수 있다.
            if (s1 == null || s2 == null) return false;

            Vector2 u1 = s1.p2.SubtractNormalized(s1.p1);
            Vector2 u2 = s2.p2.SubtractNormalized(s2.p1);

            Vector2 v1 = apex.SubtractNormalized(s1.p1);
            Vector2 v2 = s2.p2.SubtractNormalized(apex);

            // The zero-vector test catches an apex that sits exactly on s1.p1, where no direction
            // can be taken.
            if (v1.NearEqual(u1.Inverted()) || v1.NearEqual(Vector2.zeroVector)) return false;
            if (v2.NearEqual(u2.Inverted()) || v2.NearEqual(Vector2.zeroVector)) return false;

            return true;
        }

        /// <summary>
        /// Uses the intersection of the two segments' lines as the apex, then applies the
        /// directional test above. Lines that do not hit give false.
        /// </summary>
        private static bool CheckWallSegmentsNormalDirection(
            BaseWall wall1, int side1, bool begin1, 
            BaseWall wall2, int side2, bool begin2)
        {
            WallSegment s1 = WallIntersector.GetFirstWallSegment(wall1, side1, begin1);
            if (s1 == null) s1 = WallIntersector.GetNextWallSegment(wall1, side1, begin1);

            WallSegment s2 = WallIntersector.GetFirstWallSegment(wall2, side2, begin2);
            if (s2 == null) s2 = WallIntersector.GetNextWallSegment(wall2, side2, begin2);

            // 몇몇 예외 사례일 경우 1개 혹은 2개가 null 이 될 수 있다.
            if (s1 == null || s2 == null) return false;

            Intersection2.LineIntersectionResult iResult = Intersection2.IntersectionTwoLines((Line2)s1, (Line2)s2);
            if (!iResult.Hit) return false;

            return WallIntersector.CheckWallSegmentsNormalDirection(
                wall1, side1, begin1, wall2, side2, begin2, iResult.IntersectionPoint);
        }

        /// <summary>
        /// Moves seg1's end and seg2's start to p and links seg1 to seg2. It then re-links seg1's
        /// Previous to seg1, so that neighbour points at seg1 again even if it had been redirected.
        /// Any null argument gives false with nothing changed.
        /// </summary>
        private static bool EnlargeNextWallSegment(WallSegment seg1, WallSegment seg2, Vector2 p)
        {
            if (seg1 == null || seg2 == null || p == null) return false;

            // When p is seg1.p2 itself, the first copy leaves seg1 unchanged and seg2 simply snaps
            // its start onto seg1's end.
            seg1.p2.CopyValuesFrom(p);
            seg2.p1.CopyValuesFrom(p);

            // Linked list 에 대하여 이중연결.
            WallIntersector.DoubleLinkWallSegments(seg1, seg2);
            
            // 이 segment에 연결시켰던 prev 'segment'가 있다면 이 segment에 다시 연결한다.
            WallSegment prev = seg1.Previous;
            if (prev != null) WallIntersector.DoubleLinkWallSegments(prev, seg1);
            return true;
        }

        /// <summary>
        /// Segment p2를 Segment p1에 연장한다.
        /// </summary>
        private static bool EnlargeNextWallSegment(WallSegment seg1, WallSegment seg2)
        {
            if (seg1 == null || seg2 == null) return false;

            // seg1과 seg2의 한 점을 같이 공유하는지 확인한다.
            Intersection2.LineIntersectionResult iResult = Intersection2.IntersectionTwoLines((Line2)seg1, (Line2)seg2);
            // Only a result of type Intersection is used as the joint. For example, seg1
            // (0,0)-(4,0) and seg2 (5,1)-(5,5) meet at (5,0), so seg1 becomes (0,0)-(5,0) and seg2
            // becomes (5,0)-(5,5).
            if (iResult.Hit && iResult.Type == Intersection2.LineIntersectionType.Intersection)
                return WallIntersector.EnlargeNextWallSegment(seg1, seg2, iResult.IntersectionPoint);

            // 한점까지 연장하는데 실패하면 간단하게 seg2의 연결만을 한다.
            return WallIntersector.EnlargeNextWallSegment(seg1, seg2, seg1.p2);
        }

        /// <summary>
        /// Selects the first or last segment on each given face, creating a default one on an empty
        /// face, and joins them at p.
        /// </summary>
        private static bool EnlargeWallSegment(
            BaseWall wall1, int side1, bool begin1,
            BaseWall wall2, int side2, bool begin2,
            Vector2 p)
        {
            WallSegment s1 = WallIntersector.GetFirstWallSegment(wall1, side1, begin1);
            if (s1 == null) s1 = WallIntersector.GetNextWallSegment(wall1, side1, begin1);

            WallSegment s2 = WallIntersector.GetFirstWallSegment(wall2, side2, begin2);
            if (s2 == null) s2 = WallIntersector.GetNextWallSegment(wall2, side2, begin2);

            if (s1 == null || s2 == null) return false;

            return WallIntersector.EnlargeNextWallSegment(s1, s2, p);
        }

        /// <summary>
        /// Like the overload above, but the joint is the intersection of the two lines. Any hit
        /// type is accepted here, unlike the segment-level overload, which needs type Intersection.
        /// </summary>
        private static bool EnlargeWallSegment(
            BaseWall wall1, int side1, bool begin1, 
            BaseWall wall2, int side2, bool begin2)
        {
            WallSegment s1 = WallIntersector.GetFirstWallSegment(wall1, side1, begin1);
            if (s1 == null) s1 = WallIntersector.GetNextWallSegment(wall1, side1, begin1);

            WallSegment s2 = WallIntersector.GetFirstWallSegment(wall2, side2, begin2);
            if (s2 == null) s2 = WallIntersector.GetNextWallSegment(wall2, side2, begin2);

            if (s1 == null || s2 == null) return false;

            Intersection2.LineIntersectionResult iResult = Intersection2.IntersectionTwoLines((Line2)s1, (Line2)s2);
            if (!iResult.Hit) return false;

            return WallIntersector.EnlargeNextWallSegment(s1, s2, iResult.IntersectionPoint);
        }

        /// <summary>
        /// Only the list is emptied. Segments of other walls that linked to the removed ones keep
        /// those links.
        /// </summary>
        private static void ClearWallSegments(BaseWall wall, int side)
        {
            wall.WallSides[side].Segments.Clear();
        }

        /// <summary>
        /// Replaces every segment on the face with one segment p1–p2, keeping the outer links of
        /// the former first and last segments so the chain around the wall is preserved.
        /// </summary>
        private static WallSegment CreateSameWallSegment(BaseWall wall, int side, Vector2 p1, Vector2 p2)
        {
            // The outer neighbours are read before the list is cleared, because after the clear
            // they cannot be reached through this face.
            WallSegment srcSeg = WallIntersector.GetFirstWallSegment(wall, side, true);
            WallSegment lastSeg = WallIntersector.GetFirstWallSegment(wall, side, false);
            WallIntersector.ClearWallSegments(wall, side);

            WallSegment retSeg = null;
            if (srcSeg != null)
            {
                retSeg = new WallSegment(srcSeg.WallSide, p1, p2);
                wall.WallSides[side].Segments.Add(retSeg);
                // If the former first segment had no Previous, or the last had no Next,
                // DoubleLinkWallSegments skips that side and the new segment stays open there.
                WallIntersector.DoubleLinkWallSegments(srcSeg.Previous, retSeg);
                WallIntersector.DoubleLinkWallSegments(retSeg, lastSeg.Next);
            }
            else
            {
                retSeg = new WallSegment(wall.WallSides[side], p1, p2);
                wall.WallSides[side].Segments.Add(retSeg);
            }

            return retSeg;
        }

        /// <summary>
        /// isP1 true moves the start of the face's first segment to p; false moves the end of its
        /// last segment. An empty face first gets its corner-to-corner segment, which is then
        /// adjusted.
        /// </summary>
        private static void MatchWallSegmentPoint(BaseWall wall, int side, Vector2 p, bool isP1)
        {
            WallSegment seg = WallIntersector.GetFirstWallSegment(wall, side, isP1);
            if (seg == null) seg = WallIntersector.GetNextWallSegment(wall, side, isP1);

            if (isP1)
                seg.p1.CopyValuesFrom(p);
            else
                seg.p2.CopyValuesFrom(p);
        }

        /// <summary>
        /// wall is added temporarily so it is compared with the others, then removed on exit.
        /// touchInner and touchOuter are reset for each segment, so only a segment lying inside
        /// both outlines of another wall is removed.
        /// </summary>
        private static void CalcWallSegmentArea(BaseObjectCollList wallList, BaseWall wall)
        {
            wallList.Add(wall);

            foreach (IBaseObject baseObject in wallList)
            {
                BaseWall baseWall = (BaseWall)baseObject;
                bool touchInner = false, touchOuter = false;

                foreach (IBaseObject baseObject2 in wallList)
                {
                    BaseWall otherWall = (BaseWall)baseObject2;

                    if (otherWall == baseWall) continue;

                    // All four faces of baseWall are tested against otherWall.
                    for (int s = 0; s < 4; s++)
                    {
                        // Segments are collected first and removed after the scan, so the Segments
                        // list is not changed while it is being enumerated.
                        WallSegmentList deleteList = new WallSegmentList();

                        foreach (WallSegment ownSeg in baseWall.WallSides[s].Segments)
                        {
                            touchInner = false;
                            touchOuter = false;
                            if (otherWall.TopViewEdges.IsPointInside(ownSeg.p1, true, true) &&
                                otherWall.TopViewEdges.IsPointInside(ownSeg.p2, true, true))
                                touchInner = true;

                            if (otherWall.TopViewEdgesIntersected.IsPointInside(ownSeg.p1, true, true) &&
                                otherWall.TopViewEdgesIntersected.IsPointInside(ownSeg.p2, true, true))
                                touchOuter = true;

                            if (touchInner && touchOuter) deleteList.Add(ownSeg);
                        }

                        foreach (WallSegment ownSeg in deleteList)
                            baseWall.WallSides[s].Segments.Remove(ownSeg);
                    }
                }
            }

            wallList.Remove(wall);
        }

        /// <summary>
        /// Removes segments whose length is within 0.0001 of zero, restarting the scan after each
        /// removal like CleanSegmentCollection. For example, a segment of length 0.00005 goes,
        /// while one of 0.001 stays. The list is re-sorted only when something was removed.
        /// </summary>
        private static void CheckSegmentsOverlappedInner(WallSegmentList segments)
        {
            int idx = 0;
            bool isTouch = true;
            bool isModified = false;

            while (isTouch)
            {
                isTouch = false;
                for (int i = 0; i < segments.Count; i++)
                {
                    if (Util.NearZero(segments[i].Length, 0.0001))
                    {
                        isTouch = true;
                        isModified = true;
                        idx = i;
                        break;
                    }
                }
                if (!isTouch) break;

                segments.RemoveAt(idx);
            }

            if (isModified) segments.Sort(new WallSegmentComparer());
        }

        /// <summary>
        /// Flags segments that belong to wall's own outline in stages and removes them. Each stage
        /// runs only if no earlier stage flagged anything. Stage one runs only when rearCheck is
        /// true and flags segments that start at corner 0 or 2, or end at corner 3 or 1, of
        /// TopViewEdgesIntersected. Later stages test exact corner-to-corner spans, full
        /// containment, and one end inside with the other end on the outline.
        /// </summary>
        private static void ClearWallSegments(BaseWall wall, WallSegmentList segments, bool rearCheck)
        {
            bool exist = false;

            if (rearCheck)
            {
                foreach (WallSegment checkSeg in segments)
                {
                    if (checkSeg.p1.NearEqual(wall.TopViewEdgesIntersected[0]) ||
                        checkSeg.p1.NearEqual(wall.TopViewEdgesIntersected[2]))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }

                    if (checkSeg.p2.NearEqual(wall.TopViewEdgesIntersected[3]) ||
                        checkSeg.p2.NearEqual(wall.TopViewEdgesIntersected[1]))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }
                }
            }

            if (!exist)
            {
                foreach (WallSegment checkSeg in segments)
                {
                    // Flags segments running exactly between corners 0 and 3, or between corners 1
                    // and 2, in either direction.
                    if (checkSeg.p1.NearEqual(wall.TopViewEdgesIntersected[0]) &&
                        checkSeg.p2.NearEqual(wall.TopViewEdgesIntersected[3]))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }

                    if (checkSeg.p1.NearEqual(wall.TopViewEdgesIntersected[3]) &&
                        checkSeg.p2.NearEqual(wall.TopViewEdgesIntersected[0]))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }

                    if (checkSeg.p1.NearEqual(wall.TopViewEdgesIntersected[1]) &&
                        checkSeg.p2.NearEqual(wall.TopViewEdgesIntersected[2]))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }

                    if (checkSeg.p1.NearEqual(wall.TopViewEdgesIntersected[2]) &&
                        checkSeg.p2.NearEqual(wall.TopViewEdgesIntersected[1]))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }
                }
            }

            if (!exist)
            {
                foreach (WallSegment checkSeg in segments)
                {
                    // && binds tighter than ||, so a segment is flagged when both ends are inside
                    // TopViewEdges, or when both ends are inside TopViewEdgesIntersected.
                    if (wall.TopViewEdges.IsPointInside(checkSeg.p1, true, true) &&
                        wall.TopViewEdges.IsPointInside(checkSeg.p2, true, true) ||
                        wall.TopViewEdgesIntersected.IsPointInside(checkSeg.p1, true, true) &&
                        wall.TopViewEdgesIntersected.IsPointInside(checkSeg.p2, true, true))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }
                }
            }

            if (!exist)
            {
                foreach (WallSegment checkSeg in segments)
                {
                    // One end must be inside TopViewEdges and the other on any of the four edges
                    // of TopViewEdgesIntersected, with the edge index wrapping from 3 back to 0.
                    if (wall.TopViewEdges.IsPointInside(checkSeg.p1, true, true))
                    {
                        for (int j = 0; j < 4; j++)
                        {
                            int nextJ = j + 1;
                            if (nextJ >= 4) nextJ = 0;

                            if (checkSeg.p2.OnLineSegment(wall.TopViewEdgesIntersected[j],
                                wall.TopViewEdgesIntersected[nextJ], true))
                            {
                                checkSeg.Divided = true;
                                exist = true;
                                break;
                            }
                        }
                    }

                    if (wall.TopViewEdges.IsPointInside(checkSeg.p2, true, true))
                    {
                        for (int j = 0; j < 4; j++)
                        {
                            int nextJ = j + 1;
                            if (nextJ >= 4) nextJ = 0;

                            if (checkSeg.p1.OnLineSegment(wall.TopViewEdgesIntersected[j],
                                wall.TopViewEdgesIntersected[nextJ], true))
                            {
                                checkSeg.Divided = true;
                                exist = true;
                                break;
                            }
                        }
                    }
                }
            }

            // Nothing is removed unless some stage flagged a segment.
            if (exist) CleanSegmentCollection(segments);
            return;
        }

        /// <summary>
        /// Compares the segments with every other wall in wallList. A segment with both ends inside
        /// either outline of that wall is flagged. The list is cleaned after each wall, so later
        /// walls see only the surviving segments. exist is reset for each wall, so cleaning runs
        /// only when that wall flagged something.
        /// </summary>
        private static void ClearWallSegments(BaseObjectCollList wallList, BaseWall wall, WallSegmentList segments)
        {
            bool exist = false;

            foreach (IBaseObject bo in wallList)
            {
                BaseWall baseWall = (BaseWall)bo;
                if (baseWall == wall) continue;

                exist = false;
                foreach (WallSegment checkSeg in segments)
                {
                    if (baseWall.TopViewEdgesIntersected.IsPointInside(checkSeg.p1, true, true) &&
                        baseWall.TopViewEdgesIntersected.IsPointInside(checkSeg.p2, true, true) ||
                        baseWall.TopViewEdges.IsPointInside(checkSeg.p1, true, true) &&
                        baseWall.TopViewEdges.IsPointInside(checkSeg.p2, true, true))
                    {
                        checkSeg.Divided = true;
                        exist = true;
                    }
                }

                if (exist) CleanSegmentCollection(segments);
            }
        }

        /// <summary>
        /// 하나의 벽에 대하여 주위의 다른 벽들의 교차 유무를 판단하여 segment를 제거한다.
        /// </summary>
        private static void ClearWallSegments(BaseWall wall1, BaseWall wall2, BaseObjectCollList wallList, WallSegmentList segments)
        {
            // When the pair is an exception, or deletion cannot be skipped, only wall2's own
            // staged test runs, without the rear-corner stage.
            if (IsException(wall1, wall2, wallList) ||
                !CanSkipSegmentDelete(wall1, wall2))
            {
                ClearWallSegments(wall2, segments, false);
                return;
            }

            bool exist = false;
            bool touchInner = false;
            bool touchOuter = false;
            // remaining counts the segments left. On faces other than Front and Rear it stops
            // deletion before the last segment. For example, three covered segments on such a face
            // lose the first two (3→2→1) and keep the third.
            int remaining = segments.Count;

            foreach (WallSegment seg in segments)
            {
                touchOuter = false;
                touchInner = false;
                // For each segment, p1 being inside either outline of any non-exception wall sets
                // touchOuter, and p2 being inside sets touchInner. The two ends may be covered by
                // different walls.
                foreach (IBaseObject bo in wallList)
                {
                    BaseWall baseWall = (BaseWall)bo;
                    if (IsException(wall1, baseWall, wallList)) continue;

                    if (baseWall.TopViewEdgesIntersected.IsPointInside(seg.p1, true, true) ||
                        baseWall.TopViewEdges.IsPointInside(seg.p1, true, true))
                        touchOuter = true;
                    if (baseWall.TopViewEdgesIntersected.IsPointInside(seg.p2, true, true) ||
                        baseWall.TopViewEdges.IsPointInside(seg.p2, true, true))
                        touchInner = true;
                }

                if (touchInner && touchOuter)
                {
                    // Front and Rear face segments are removed whenever both ends are covered,
                    // even if that empties the face.
                    if (seg.WallSide.Location == WallFaceLocation.Front ||
                        seg.WallSide.Location == WallFaceLocation.Rear)
                    {
                        seg.Divided = true;
                        exist = true;
                    }
                    else
                    {
                        if (remaining > 1)
                        {
                            seg.Divided = true;
                            exist = true;
                            remaining--;
                        }
                    }
                }
            }
            if (exist) CleanSegmentCollection(segments);
        }

        /// <summary>
        /// Two walls count as the same kind only when their dormer, insertion and interim flags all
        /// match.
        /// </summary>
        private static bool HitSecKindOfWall(BaseWall wall1, BaseWall wall2)
        {
            // 1. 지붕벽인가
            if (wall1.IsDormerWall != wall2.IsDormerWall) return false;
            // 2. 문/창틀벽인가
            if (wall1.IsInsertionWall != wall2.IsInsertionWall) return false;
            // WallType is compared only when neither wall is an insertion wall. Two insertion
            // walls pass this step whatever their types.
            if (!wall1.IsInsertionWall && !wall2.IsInsertionWall &&
                wall1.Props.WallType != wall2.Props.WallType) return false;
            // 3. 중간벽인가
            if (wall1.IsInterim != wall2.IsInterim) return false;

            return true;
        }

        /// <summary>
        /// Uses the direct result when it is not None. Otherwise, if the two intersected outlines
        /// have no relation at all, it returns wall1's first non-None location against any third
        /// wall in the list. In every other case it returns Between, including when the outlines
        /// relate but the direct check gave None.
        /// </summary>
        private static IntersectionLocation GetIntersectionLocationW1W2(BaseWall wall1, BaseWall wall2, BaseObjectCollList wallList, bool titleOnly)
        {
            IntersectionLocation location = GetIntersectionLocationW1W2(wall1, wall2, titleOnly);
            if (location != IntersectionLocation.None) return location;

            if (Intersection2.RelationTwoPolygons(wall1.TopViewEdgesIntersected,
                wall2.TopViewEdgesIntersected) == Intersection2.PolyRelationType.None)
            {
                foreach (IBaseObject baseObject in wallList)
                {
                    BaseWall wall3 = (BaseWall)baseObject;
                    if (wall3 == wall1 || wall3 == wall2) continue;
                    location = GetIntersectionLocation(wall1, wall3);
                    if (location != IntersectionLocation.None) return location;
                }
            }

            return IntersectionLocation.Between;
        }

        /// <summary>
        /// Registers on fromWall every candidate whose location against fromWall equals location.
        /// The reverse record is added on the candidate only when it sees fromWall at a non-None
        /// location. fromWall itself is skipped.
        /// </summary>
        private static void AddWallIntersectionLocationEqualTo(
            BaseWall fromWall, BaseObjectCollList candidateList, 
            bool titleOnly, IntersectionLocation location)
        {
            foreach (IBaseObject t in candidateList)
            {
                BaseWall w = (BaseWall)t;
                if (fromWall == w) continue;

                IntersectionLocation location2 = GetIntersectionLocationW1W2(fromWall, w, titleOnly);
                if (location2 != location) continue;

                // w가 fromWall에 대하여 좌/우에 설치되어 있다.
                fromWall.AddToIntersectedWalls(w, location2);
                
                // 이제 w는 fromWall과 교차하는지 알아봐야 한다.
                location2 = GetIntersectionLocationW1W2(w, fromWall, titleOnly);
                // 교차하지 않는 경우 다음으로 넘어간다.
                if (location2 == IntersectionLocation.None) continue;

                // 두 벽이 교차한다면 둘을 등록한다.
                w.AddToIntersectedWalls(fromWall, location2);
            }
        }

        /// <summary>
        /// Registers each candidate at a non-None location against fromWall. When the candidate
        /// also sees fromWall at a non-None location, the reverse record is added, and the
        /// candidates sharing that same location against the candidate are registered too. That
        /// spread always uses titleOnly true, whatever was passed in. Returns whether any record
        /// was added.
        /// </summary>
        private static bool AddWallIntersectionLocationTo(
            BaseWall fromWall, BaseObjectCollList candidateList, bool titleOnly)
        {
            bool found = false;

            foreach (IBaseObject t in candidateList)
            {
                BaseWall w = (BaseWall)t;
                IntersectionLocation location = GetIntersectionLocationW1W2(fromWall, w, titleOnly);
        
                // w가 fromWall에 대하여 좌/우에 설치되어 있지 않으면
                if (location == IntersectionLocation.None) continue;
        
                found = true;
                // w가 fromWall에 대하여 좌/우에 설치되어 있다.
                fromWall.AddToIntersectedWalls(w, location);
                
                // 이제 w는 fromWall과 교차하는지 알아봐야 한다.
                location = GetIntersectionLocationW1W2(w, fromWall, titleOnly);
                // 교차하지 않는 경우 다음으로 넘어간다.
                if (location == IntersectionLocation.None) continue;

                // 두 벽이 교차한다면 둘을 등록하고 w에 연결된 다른 벽도 검사한다.
                found = true;
                w.AddToIntersectedWalls(fromWall, location);

                AddWallIntersectionLocationEqualTo(w, candidateList, true, location);
            }

            return found;
        }
        
        /// <summary>
        /// For each record of w at the given location, the partner wall loses its record pointing
        /// back at w. With refer set and a real location removed, the partner is passed to
        /// EliminateIntersectionNotMatch at that location. Otherwise the partner is passed only if
        /// it has no record left at that location. When no back record was found, referLocation
        /// stays None, and the test checks the partner's None records instead.
        /// </summary>
        private static void EliminateIntersectionEqual(BaseWall w, IntersectionLocation location, bool refer)
        {
            foreach (IntersectionWall iw in w.intersectedWalls)
            {
                if (iw.Location != location) continue;

                BaseWall wall = w.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
                if (wall == null) continue;
                bool exist = false;

                IntersectionLocation referLocation = IntersectionLocation.None;
                foreach (IntersectionWall referIw in wall.intersectedWalls)
                {
                    if (referIw.WallGuid != w.ObjectGuid) continue;
                    exist = true;
                    referLocation = referIw.Location;
                    wall.intersectedWalls.Remove(referIw);
                    // break right after Remove, so the loop never continues over the changed list.
                    break;
                }

                if (refer && exist && referLocation != IntersectionLocation.None)
                {
                    EliminateIntersectionNotMatch(wall, referLocation, true);
                }
                else
                {
                    bool send = true;
                    foreach (object o in wall.intersectedWalls)
                    {
                        if (((IntersectionWall)o).Location == referLocation)
                        {
                            send = false;
                            break;
                        }
                    }
                    if (send)
                    {
                        EliminateIntersectionNotMatch(wall, referLocation, true);
                    }
                }
            }

            return;
        }

        /// <summary>
        /// Removes referWall's record pointing at src and, if one was found at a real location,
        /// passes referWall to EliminateIntersectionNotMatch at that location. When no such record
        /// exists, nothing changes.
        /// </summary>
        private static void EliminateIntersectionNotIdentical(BaseWall src, BaseWall referWall, IntersectionLocation location)
        {
            bool fs = false;
            IntersectionLocation referLocation = IntersectionLocation.None;

            foreach (IntersectionWall iw in referWall.intersectedWalls)
            {
                if (iw.WallGuid != src.ObjectGuid) continue;

                fs = true;
                referLocation = iw.Location;
                // Only the first matching record is removed; the loop stops at once, before
                // enumerating the changed list again.
                referWall.intersectedWalls.Remove(iw);
                break;
            }

            if (fs && referLocation != IntersectionLocation.None)
            {
                WallIntersector.EliminateIntersectionNotMatch(referWall, referLocation, true);
            }
        }
    }
}
