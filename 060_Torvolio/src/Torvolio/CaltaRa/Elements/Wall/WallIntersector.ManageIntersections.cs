using System.Collections;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Wall
{
	public sealed partial class WallIntersector
	{
		#region Joint dispatch

		/// <summary>
		/// Joins two walls at the given locations: L joins (both at an end), T joins (one met
		/// between its ends) and X joins (both met between their ends). Returns true when the
		/// outlines were changed.
		/// </summary>
		private static bool ManageWallIntersection(BaseWall wall, IntersectionLocation location, BaseWall other, IntersectionLocation otherLocation)
		{
			if (wall == null || other == null || wall == other)
			{
				return false;
			}
			if (location == IntersectionLocation.None || otherLocation == IntersectionLocation.None)
			{
				return false;
			}
			if (!HasWallSegments(wall, 0) || !HasWallSegments(wall, 2) || !HasWallSegments(other, 0) || !HasWallSegments(other, 2))
			{
				return false;
			}
			return CheckAtSameCenterPointAndLength(wall, location, other, otherLocation);
		}

		private static bool ManagePerpendicularIntersection(BaseWall wall, IntersectionLocation location, BaseWall other, IntersectionLocation otherLocation)
		{
			return ManageWallIntersection(wall, location, other, otherLocation);
		}

		private static bool ManageBetweenIntersection(BaseWall wall, IntersectionLocation location, BaseWall other, IntersectionLocation otherLocation)
		{
			return ManageWallIntersection(wall, location, other, otherLocation);
		}

		/// <summary>
		/// Second try for a pair the standard joint left unchanged: the segment based pair trim.
		/// </summary>
		private static bool ManageBetweenIntersectionAlternative(BaseWall wall, IntersectionLocation location, BaseWall other, IntersectionLocation otherLocation)
		{
			if (location == IntersectionLocation.None || otherLocation == IntersectionLocation.None)
			{
				return false;
			}
			return IntersectWallPair(wall, other, location, otherLocation, true, true);
		}

		/// <summary>
		/// One step of the walk around a corner where several walls meet at their ends.
		/// </summary>
		private static bool ManageSlopedIntersection(BaseWall wall, BaseWall other, IntersectionLocation location, IntersectionLocation otherLocation, bool trimBetween, bool checkBetween)
		{
			if (location == IntersectionLocation.None || otherLocation == IntersectionLocation.None)
			{
				return false;
			}
			return IntersectWallPair(wall, other, location, otherLocation, trimBetween, checkBetween);
		}

		/// <summary>
		/// Several walls at one location of wall: crossings in its middle are cut against it, walls
		/// meeting at one of its ends are joined in a chain round the corner. The list given is
		/// not changed.
		/// </summary>
		private static void ManageParallelIntersection(BaseWall wall, IntersectionLocation location, BaseObjectCollList walls)
		{
			if (wall == null || walls == null || walls.Count == 0)
			{
				return;
			}
			BaseObjectCollList list = new BaseObjectCollList();
			foreach (IBaseObject item in walls)
			{
				if ((object)item != (object)wall)
				{
					AddWallToBaseObjectCollList((BaseWall)item, list);
				}
			}
			if (location == IntersectionLocation.Between)
			{
				IntersectCrossingWalls(wall, list);
			}
			else
			{
				IntersectWallChain(wall, location, list);
			}
			wall.BuildEdgesFromSegments(false);
			foreach (IBaseObject item in walls)
			{
				((BaseWall)item).BuildEdgesFromSegments(false);
			}
		}

		/// <summary>
		/// Ends of both walls, each end without another joint: an L join.
		/// </summary>
		private static bool CheckAtSameCenterPointFreeEnds(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
		{
			if (v1 == IntersectionLocation.Between || v2 == IntersectionLocation.Between || v1 == IntersectionLocation.None || v2 == IntersectionLocation.None)
			{
				return false;
			}
			if (wall1.Direction.NearEqual(wall2.Direction, dlz) || wall1.Direction.NearEqual(wall2.Direction.Inverted(), dlz))
			{
				return false;
			}
			if (HasOtherJointAt(wall1, v1, wall2) || HasOtherJointAt(wall2, v2, wall1))
			{
				return false;
			}
			return CheckAtSameCenterVertexAngled_2(wall1, v1, wall2, v2);
		}

		/// <summary>
		/// Angled walls meeting at their ends (L join): the long sides of both are trimmed or
		/// extended to their common corners and the end faces at the joint are removed.
		/// </summary>
		private static bool CheckAtSameCenterVertexAngled_2(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
		{
			if (v1 == IntersectionLocation.Between || v2 == IntersectionLocation.Between || v1 == IntersectionLocation.None || v2 == IntersectionLocation.None)
			{
				return false;
			}
			IntersectEnds(wall1, v1, wall2, v2);
			wall1.BuildEdgesFromSegments(false);
			wall2.BuildEdgesFromSegments(false);
			return true;
		}

		/// <summary>
		/// Joins walls of which at least one is met between its ends: both between gives an X
		/// join, one between a T join.
		/// </summary>
		private static bool CheckMergeCenterLine(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
		{
			if (v1 == IntersectionLocation.Between && v2 == IntersectionLocation.Between)
			{
				if (wall1 is DivideRoomWall || wall2 is DivideRoomWall)
				{
					return SplitCrossingDividingWalls(wall1, v1, wall2, v2);
				}
				return MakeIntersectionBetweenTwoWalls(wall1, v1, wall2, v2);
			}
			if (v2 == IntersectionLocation.Between)
			{
				return CheckBeginningToMidConnection(wall1, v1, wall2, v2);
			}
			if (v1 == IntersectionLocation.Between)
			{
				return CheckBeginningToMidConnection(wall2, v2, wall1, v1);
			}
			return false;
		}

		/// <summary>
		/// T join: the end (v1) of wall1 meets wall2 between its ends. Wall1's long sides are
		/// trimmed or extended to the side of wall2 that faces it, that side of wall2 is opened
		/// between the two new corners, the outlines are linked through the opening and wall1's
		/// end face is removed. Returns false, changing nothing, when wall1's sides do not reach
		/// a segment of wall2.
		/// </summary>
		private static bool CheckBeginningToMidConnection(BaseWall wall1, IntersectionLocation v1, BaseWall wall2, IntersectionLocation v2)
		{
			if (v1 != IntersectionLocation.Beginning && v1 != IntersectionLocation.End)
			{
				return false;
			}
			if (wall2 is DivideRoomWall)
			{
				return ConnectDivideRoomWallEnd(wall1, v1, wall2, v2);
			}
			bool begin = v1 == IntersectionLocation.Beginning;
			// Side 0 runs from corner 0 (beginning) to corner 1 (end), side 2 from corner 2 (end)
			// to corner 3 (beginning).
			WallSegment side0 = GetNextWallSegment(wall1, 0, begin);
			WallSegment side2 = GetNextWallSegment(wall1, 2, !begin);
			if (side0 == null || side2 == null)
			{
				return false;
			}
			Line2 centerLine = new Line2(wall1.CenterLine);
			Vector2 endPoint = begin ? centerLine.p1 : centerLine.p2;
			Vector2 inward = begin ? centerLine.p2.SubtractNormalized(centerLine.p1) : centerLine.p1.SubtractNormalized(centerLine.p2);
			// The facing side of wall2 is the long side whose crossing with wall1's centre line
			// lies furthest towards wall1's body. Where that side is already opened for wall1 (the
			// joint is made), no segment of it is crossed and nothing is cut again.
			WallSegment facing = null;
			double best = double.MinValue;
			for (int side = 0; side < 4; side += 2)
			{
				WallSegmentList sideSegments = wall2.WallSides[side].Segments;
				if (sideSegments.Count == 0)
				{
					continue;
				}
				WallSegment candidate = GetInIntersectWall_Segment(wall2, side, centerLine);
				Intersection2.LineIntersectionResult hit = Intersection2.IntersectionTwoLines(sideSegments[0].p1, sideSegments[sideSegments.Count - 1].p2, centerLine.p1, centerLine.p2);
				if (hit.IntersectionPoint == null)
				{
					continue;
				}
				Vector2 toHit = hit.IntersectionPoint - endPoint;
				double along = toHit.x * inward.x + toHit.y * inward.y;
				if (along > best)
				{
					best = along;
					facing = candidate;
				}
			}
			if (facing == null)
			{
				return false;
			}
			Intersection2.LineIntersectionResult r0 = Intersection2.IntersectionTwoLines(side0, facing);
			Intersection2.LineIntersectionResult r2 = Intersection2.IntersectionTwoLines(side2, facing);
			if (r0.IntersectionPoint == null || r2.IntersectionPoint == null)
			{
				return false;
			}
			Vector2 corner0 = r0.IntersectionPoint;
			Vector2 corner2 = r2.IntersectionPoint;
			// Both new corners must lie on the facing segment, or the wall end misses it.
			if (!corner0.OnLineSegment(facing.p1, facing.p2, true, dlz) || !corner2.OnLineSegment(facing.p1, facing.p2, true, dlz))
			{
				return false;
			}
			// The segment that starts at the joint and the one that ends there.
			WallSegment startSeg = begin ? side0 : side2;
			WallSegment endSeg = begin ? side2 : side0;
			if (begin)
			{
				side0.p1.CopyValuesFrom(corner0);
				side2.p2.CopyValuesFrom(corner2);
			}
			else
			{
				side0.p2.CopyValuesFrom(corner0);
				side2.p1.CopyValuesFrom(corner2);
			}
			Vector2 startPoint = begin ? corner0 : corner2;
			Vector2 endPointSeg = begin ? corner2 : corner0;
			Vector2 nearPoint = facing.p1.GetDistanceTo(startPoint) <= facing.p1.GetDistanceTo(endPointSeg) ? startPoint : endPointSeg;
			Vector2 farPoint = (object)nearPoint == (object)startPoint ? endPointSeg : startPoint;
			// The facing segment is opened: the first piece runs up to the near corner, the
			// original keeps the part from the far corner on.
			WallSegment firstPiece = new WallSegment(facing);
			firstPiece.p2.CopyValuesFrom(nearPoint);
			facing.p1.CopyValuesFrom(farPoint);
			WallSegmentList segments = wall2.WallSides[(int)facing.WallSide.Location].Segments;
			segments.Insert(segments.IndexOf(facing), firstPiece);
			if ((object)facing.Previous != (object)facing)
			{
				DoubleLinkWallSegments(facing.Previous, firstPiece);
			}
			else
			{
				firstPiece.Previous = firstPiece;
			}
			if ((object)nearPoint == (object)startPoint)
			{
				DoubleLinkWallSegments(firstPiece, startSeg);
				DoubleLinkWallSegments(endSeg, facing);
			}
			wall1.WallSides[begin ? 3 : 1].Segments.Clear();
			wall1.BuildEdgesFromSegments(false);
			wall2.BuildEdgesFromSegments(false);
			return true;
		}

		/// <summary>
		/// A room divider meeting an ordinary wall: the divider's end is attached to the wall, or
		/// the wall's end to the divider.
		/// </summary>
		private static bool CheckDivideRoomWallConnection(BaseWall divider, IntersectionLocation v1, BaseWall wall, IntersectionLocation v2)
		{
			if ((v1 == IntersectionLocation.Between) == (v2 == IntersectionLocation.Between))
			{
				return false;
			}
			return ConnectDivideRoomWallEnd(divider, v1, wall, v2);
		}

		#endregion

		#region Finding the walls to join

		/// <summary>
		/// The walls of the foil that w joins, without those DropNonJoiningWalls rules out.
		/// </summary>
		private static BaseObjectCollList ReportIntersections(BaseWall w, BFoil foil, BStory story, bool breakNewWall)
		{
			if (w == null || foil == null)
			{
				return null;
			}
			// With breakNewWall only the walls listed before w are looked at, so a wall being
			// re-added is joined to the ones already in place.
			BaseObjectCollList found = CollectJoiningWalls(w, foil, story, breakNewWall);
			DropNonJoiningWalls(w, found);
			return found;
		}

		/// <summary>
		/// Records the joint between w and each listed wall on both walls where it is not recorded
		/// yet.
		/// </summary>
		private static void ConnectIntersectedWallsIfDont(BaseWall w, BaseObjectCollList walls)
		{
			if (w == null || walls == null)
			{
				return;
			}
			foreach (IBaseObject item in walls)
			{
				BaseWall other = item as BaseWall;
				if (other == null || other == w)
				{
					continue;
				}
				if (GetStoredLocation(w, other) == IntersectionLocation.None)
				{
					IntersectionLocation location = GetIntersectionLocationW1W2(w, other);
					if (location != IntersectionLocation.None)
					{
						w.AddToIntersectedWalls(other, location);
					}
				}
				if (GetStoredLocation(other, w) == IntersectionLocation.None)
				{
					IntersectionLocation location = GetIntersectionLocationW1W2(other, w);
					if (location != IntersectionLocation.None)
					{
						other.AddToIntersectedWalls(w, location);
					}
				}
			}
		}

		/// <summary>
		/// False when w has no room of its own: all its corners lie in the outline of one listed
		/// wall. With dropEnclosed, listed walls lying wholly inside w are taken out of the list.
		/// </summary>
		private static bool ManageAvailableSpace(BaseWall w, BaseObjectCollList walls, bool dropEnclosed)
		{
			if (w == null || walls == null)
			{
				return false;
			}
			BaseObjectCollList enclosed = new BaseObjectCollList();
			foreach (IBaseObject item in walls)
			{
				BaseWall other = (BaseWall)item;
				if (AllCornersInside(w.TopViewEdges, other.TopViewEdgesIntersected))
				{
					return false;
				}
				if (dropEnclosed && AllCornersInside(other.TopViewEdges, w.TopViewEdgesIntersected))
				{
					enclosed.Add(other);
				}
			}
			foreach (IBaseObject item in enclosed)
			{
				walls.Remove(item);
				w.RemoveFromIntersectedWalls((BaseWall)item);
			}
			return walls.Count > 0;
		}

		/// <summary>
		/// Adds to walls the walls that the listed walls join at the point where they meet w and
		/// that touch w too, so that all walls of a corner are joined together. Walls in exclude
		/// are not added.
		/// </summary>
		private static void AddAdditionalInformation(BaseWall w, BaseObjectCollList walls, BaseObjectCollList exclude)
		{
			if (w == null || walls == null)
			{
				return;
			}
			BaseObjectCollList added = new BaseObjectCollList();
			foreach (IBaseObject item in walls)
			{
				BaseWall other = (BaseWall)item;
				IntersectionLocation atOther = GetStoredLocation(other, w);
				if (atOther == IntersectionLocation.None)
				{
					continue;
				}
				foreach (IntersectionWall iw in other.intersectedWalls)
				{
					if (iw.Location != atOther)
					{
						continue;
					}
					BaseWall neighbor = w.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
					if (neighbor == null || neighbor == w || walls.Contains(neighbor) || added.Contains(neighbor) || (exclude != null && exclude.Contains(neighbor)))
					{
						continue;
					}
					if (GetIntersectionLocationW1W2(w, neighbor) != IntersectionLocation.None)
					{
						added.Add(neighbor);
					}
				}
			}
			foreach (IBaseObject item in added)
			{
				walls.Add(item);
			}
			ConnectIntersectedWallsIfDont(w, added);
		}

		/// <summary>
		/// Where w2 meets w1: from the trimmed outlines, else from the plain outlines, else the
		/// recorded location.
		/// </summary>
		public static IntersectionLocation GetIntersectionLocationW1W2(BaseWall w1, BaseWall w2)
		{
			if (w1 == null || w2 == null)
			{
				return IntersectionLocation.None;
			}
			IntersectionLocation location = GetIntersectionLocationW1W2(w1, w2, true);
			if (location == IntersectionLocation.None)
			{
				location = GetIntersectionLocationW1W2(w1, w2, false);
			}
			if (location == IntersectionLocation.None)
			{
				location = GetStoredLocation(w1, w2);
			}
			return location;
		}

		private static IntersectionLocation GetIntersectionLocation(BaseWall wall1, BaseWall wall2, BaseObjectCollList wallList, bool titleOnly)
		{
			return GetIntersectionLocationW1W2(wall1, wall2, wallList, titleOnly);
		}

		/// <summary>
		/// True when p2 meets p1 between p1's end faces: the outlines overlap (checked by the
		/// caller) and no corner of p1 lies in p2.
		/// </summary>
		private static bool IsPolygonIntersectionBetween(Poly2 p1, Poly2 p2)
		{
			for (int i = 0; i < 4; i++)
			{
				if (p2.IsPointInside(p1[i], true, true))
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// True when a corner of p1's beginning face (corners 0 and 3) lies in p2.
		/// </summary>
		private static bool IsPolygonIntersectionAtBeginning(Poly2 p1, Poly2 p2)
		{
			return p2.IsPointInside(p1[0], true, true) || p2.IsPointInside(p1[3], true, true);
		}

		#endregion

		#region Updating and removing joints

		/// <summary>
		/// Restores the shape of w at loc before a fixed joint there is made again: an end gets
		/// its own end face back.
		/// </summary>
		private static void PrepareIntersectionLocation(BaseWall w, IntersectionLocation loc, bool keepIntersectedEdges)
		{
			if (w == null || (loc != IntersectionLocation.Beginning && loc != IntersectionLocation.End))
			{
				return;
			}
			RestoreWallEnd(w, loc, keepIntersectedEdges);
			w.BuildEdgesFromSegments(false);
		}

		/// <summary>
		/// A neighbour of a moved wall: its shape at loc is given back, so that the joint can be
		/// made again from the new position. A cut in its middle is closed.
		/// </summary>
		private static void UpdateIntersectionOfApproachedWall(BaseWall wall, IntersectionLocation loc, bool keepIntersectedEdges)
		{
			if (wall == null)
			{
				return;
			}
			if (loc == IntersectionLocation.Between)
			{
				AdjustWallSides(wall, loc, true);
			}
			else if (loc != IntersectionLocation.None)
			{
				RestoreWallEnd(wall, loc, keepIntersectedEdges);
			}
			wall.BuildEdgesFromSegments(false);
		}

		/// <summary>
		/// Gives every long side of wall a segment again and drops segments of zero length.
		/// </summary>
		private static void CheckSegmentUpdated(BaseWall wall)
		{
			if (wall == null)
			{
				return;
			}
			for (int side = 0; side < 4; side++)
			{
				RemoveDuplicateAndZeroLengthSegments(wall.WallSides[side].Segments);
			}
			wall.BuildEdgesFromSegments(false);
		}

		/// <summary>
		/// The wall w is going away: the walls it joins at loc forget it, and a wall that keeps no
		/// other joint at that end gets its end face back. With removeOwn, w forgets them too.
		/// </summary>
		private static void CheckWallIntersectionLocation(BaseWall w, IntersectionLocation loc, bool removeOwn)
		{
			if (w == null)
			{
				return;
			}
			foreach (IntersectionWall iw in new ArrayList(w.intersectedWalls))
			{
				if (iw.Location != loc)
				{
					continue;
				}
				BaseWall neighbor = w.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
				if (neighbor == null)
				{
					continue;
				}
				IntersectionLocation neighborLocation = GetStoredLocation(neighbor, w);
				neighbor.RemoveFromIntersectedWalls(w);
				if (removeOwn)
				{
					w.RemoveFromIntersectedWalls(neighbor);
				}
				if ((neighborLocation == IntersectionLocation.Beginning || neighborLocation == IntersectionLocation.End) && !HasOtherJointAt(neighbor, neighborLocation, w))
				{
					RestoreWallEnd(neighbor, neighborLocation, false);
					neighbor.BuildEdgesFromSegments(false);
				}
			}
		}

		/// <summary>
		/// Closes the opening that w made in the middle of neighbor and drops the joint between
		/// them (unless keepLink).
		/// </summary>
		private static void NeighborRemoveIntersection(BaseWall neighbor, BaseWall w, IntersectionLocation location, bool keepLink)
		{
			if (neighbor == null || w == null)
			{
				return;
			}
			AdjustWallSides(neighbor, IntersectionLocation.Between, true);
			if (!keepLink)
			{
				neighbor.RemoveFromIntersectedWalls(w);
			}
			neighbor.BuildEdgesFromSegments(false);
		}

		/// <summary>
		/// Drops the joints that wall records at location with walls that no longer meet it
		/// there; with refer, those walls drop their joint with wall too.
		/// </summary>
		private static void EliminateIntersectionNotMatch(BaseWall wall, IntersectionLocation location, bool refer)
		{
			if (wall == null || location == IntersectionLocation.None)
			{
				return;
			}
			foreach (IntersectionWall iw in new ArrayList(wall.intersectedWalls))
			{
				if (iw.Location != location)
				{
					continue;
				}
				BaseWall other = wall.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
				if (other != null && GetIntersectionLocationW1W2(wall, other, true) == location)
				{
					continue;
				}
				wall.intersectedWalls.Remove(iw);
				if (refer && other != null)
				{
					other.RemoveFromIntersectedWalls(wall);
				}
			}
		}

		/// <summary>
		/// After the joints of w are made, its length and those of the affected walls are taken
		/// again from their side segments; with moveCenterLine, the centre line ends of w are
		/// moved onto its trimmed end faces as well.
		/// </summary>
		private static void SetLengthLocationDependentOfPerpendicularWalls(BaseWall w, bool moveCenterLine, BaseObjectCollList affectedWalls)
		{
			if (w == null)
			{
				return;
			}
			if (moveCenterLine)
			{
				Poly2 edges = w.TopViewEdgesIntersected;
				w.CenterLine.p1 = new Vector3(edges[0].MidPoint(edges[3]), w.CenterLine.p1.z);
				w.CenterLine.p2 = new Vector3(edges[1].MidPoint(edges[2]), w.CenterLine.p2.z);
			}
			w.AdjustLength();
			if (affectedWalls != null)
			{
				AddWallToBaseObjectCollList(w, affectedWalls);
			}
		}

		/// <summary>
		/// Pairs the segment clearing leaves alone: a wall with itself, walls of another kind, and
		/// walls not in the list.
		/// </summary>
		private static bool IsException(BaseWall wall1, BaseWall wall2, BaseObjectCollList wallList)
		{
			if (wall1 == wall2 || !HitSecKindOfWall(wall1, wall2))
			{
				return true;
			}
			return wallList != null && !wallList.Contains(wall2);
		}

		/// <summary>
		/// The full segment clearing is needed only when wall1 holds no corner inside wall2.
		/// </summary>
		private static bool CanSkipSegmentDelete(BaseWall wall1, BaseWall wall2)
		{
			return !WallsAreOverlapping(wall1, wall2);
		}

		#endregion

		#region Helpers

		private static bool HasOtherJointAt(BaseWall wall, IntersectionLocation location, BaseWall except)
		{
			foreach (IntersectionWall iw in wall.intersectedWalls)
			{
				if (iw.Location == location && iw.WallGuid != except.ObjectGuid)
				{
					return true;
				}
			}
			return false;
		}

		private static bool AllCornersInside(Poly2 inner, Poly2 outer)
		{
			if (inner.PointCount < 4 || outer.PointCount < 3)
			{
				return false;
			}
			for (int i = 0; i < 4; i++)
			{
				if (!outer.IsPointInside(inner[i], true, true))
				{
					return false;
				}
			}
			return true;
		}

		#endregion
	}
}
