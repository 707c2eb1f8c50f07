using Torvolio.CaltaRa.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Wall
{
	public sealed partial class WallIntersector
	{
		#region Segment search

		/// <summary>
		/// The segment of the side that the line through line's ends crosses; null if none does.
		/// </summary>
		private static WallSegment GetInIntersectWall_Segment(BaseWall wall, int side, Line2 line)
		{
			if (!HasWallSegments(wall, side))
			{
				return null;
			}
			foreach (WallSegment segment in wall.WallSides[side].Segments)
			{
				Intersection2.LineIntersectionResult hit = Intersection2.IntersectionTwoLines(segment.p1, segment.p2, line.p1, line.p2);
				if (hit.IntersectionPoint != null && (hit.Type == Intersection2.LineIntersectionType.InsideBoth || hit.Type == Intersection2.LineIntersectionType.InsideLine1))
				{
					return segment;
				}
			}
			return null;
		}

		/// <summary>
		/// The segment of the side crossed by the line through segment; point gets the crossing.
		/// Of several, the first in side order is taken, or the last with last set.
		/// </summary>
		private static WallSegment FindSegmentIntersectWorld(BaseWall wall, int side, WallSegment segment, ref Vector2 point, bool last)
		{
			if (segment == null || !HasWallSegments(wall, side))
			{
				return null;
			}
			WallSegment found = null;
			foreach (WallSegment candidate in wall.WallSides[side].Segments)
			{
				Intersection2.LineIntersectionResult hit = Intersection2.IntersectionTwoLines(candidate.p1, candidate.p2, segment.p1, segment.p2);
				if (hit.IntersectionPoint == null || (hit.Type != Intersection2.LineIntersectionType.InsideBoth && hit.Type != Intersection2.LineIntersectionType.InsideLine1))
				{
					continue;
				}
				found = candidate;
				point.CopyValuesFrom(hit.IntersectionPoint);
				if (!last)
				{
					break;
				}
			}
			return found;
		}

		/// <summary>
		/// The segment of the side nearest to point; with onSegment, only a segment the point
		/// lies on (within dlz).
		/// </summary>
		private static WallSegment FindTheNearestSegment(BaseWall wall, int side, Vector2 point, bool onSegment)
		{
			if (point == null || !HasWallSegments(wall, side))
			{
				return null;
			}
			WallSegment nearest = null;
			double min = double.MaxValue;
			foreach (WallSegment segment in wall.WallSides[side].Segments)
			{
				if (onSegment && !point.OnLineSegment(segment.p1, segment.p2, true, dlz))
				{
					continue;
				}
				double distance = DistanceToSegment(point, segment);
				if (distance < min)
				{
					min = distance;
					nearest = segment;
				}
			}
			return nearest;
		}

		private static WallSegment GetNearestIntersectWall_Segment(BaseWall wall, int side, Vector2 point, bool onSegment)
		{
			return FindTheNearestSegment(wall, side, point, onSegment);
		}

		private static double DistanceToSegment(Vector2 point, Line2 segment)
		{
			Vector2 foot = segment.PerpendicularPoint(point);
			if (foot != null && foot.OnLineSegment(segment.p1, segment.p2, true, dlz))
			{
				return point.GetDistanceTo(foot);
			}
			return System.Math.Min(point.GetDistanceTo(segment.p1), point.GetDistanceTo(segment.p2));
		}

		#endregion

		#region Splitting segments

		/// <summary>
		/// Splits segment at point: with before, the new segment takes the part up to point and is
		/// put in front of segment (which then starts at point), otherwise it takes the part from
		/// point on and follows segment. The chain links are carried over.
		/// </summary>
		private static WallSegment CreateEdgeSplitterSegment(WallSegment segment, Vector2 point, bool before)
		{
			WallSegmentList segments = segment.WallSide.Segments;
			int index = segments.IndexOf(segment);
			WallSegment piece = new WallSegment(segment);
			if (before)
			{
				piece.p2.CopyValuesFrom(point);
				segment.p1.CopyValuesFrom(point);
				WallSegment previous = segment.Previous;
				if ((object)previous != (object)segment)
				{
					DoubleLinkWallSegments(previous, piece);
				}
				else
				{
					piece.Previous = piece;
				}
				piece.Next = piece;
				segments.Insert(index < 0 ? 0 : index, piece);
			}
			else
			{
				piece.p1.CopyValuesFrom(point);
				segment.p2.CopyValuesFrom(point);
				WallSegment next = segment.Next;
				if ((object)next != (object)segment)
				{
					DoubleLinkWallSegments(piece, next);
				}
				else
				{
					piece.Next = piece;
				}
				piece.Previous = piece;
				segments.Insert(index < 0 ? segments.Count : index + 1, piece);
			}
			return piece;
		}

		/// <summary>
		/// Splits every segment of the list that cutter crosses inside both, keeping list order.
		/// </summary>
		private static void IntersectAndSplit(WallSegmentList segments, Line2 cutter)
		{
			for (int i = 0; i < segments.Count; i++)
			{
				WallSegment segment = segments[i];
				Intersection2.LineIntersectionResult hit = Intersection2.IntersectionTwoLines(segment.p1, segment.p2, cutter.p1, cutter.p2);
				if (hit.Type != Intersection2.LineIntersectionType.InsideBoth || hit.IntersectionPoint == null)
				{
					continue;
				}
				Vector2 point = hit.IntersectionPoint;
				if (point.NearEqual(segment.p1, dlz) || point.NearEqual(segment.p2, dlz))
				{
					continue;
				}
				WallSegment piece = new WallSegment(segment);
				piece.p1.CopyValuesFrom(point);
				segment.p2.CopyValuesFrom(point);
				segments.Insert(i + 1, piece);
			}
		}

		/// <summary>
		/// Removes segments of near zero length and second copies of the same segment.
		/// </summary>
		private static void RemoveDuplicateAndZeroLengthSegments(WallSegmentList segments)
		{
			for (int i = segments.Count - 1; i >= 0; i--)
			{
				WallSegment segment = segments[i];
				bool remove = segment.p1.NearEqual(segment.p2, dlz);
				for (int j = 0; j < i && !remove; j++)
				{
					remove = segments[j].p1.NearEqual(segment.p1, dlz) && segments[j].p2.NearEqual(segment.p2, dlz);
				}
				if (remove)
				{
					segments.RemoveAt(i);
				}
			}
		}

		/// <summary>
		/// Drops the segments of near zero length and links the remaining ones that touch.
		/// </summary>
		private static void OrganizeWallSegmentList(WallSegmentList segments)
		{
			for (int i = segments.Count - 1; i >= 0; i--)
			{
				if (Util.NearZero(segments[i].Length))
				{
					segments.RemoveAt(i);
				}
			}
			for (int i = 0; i + 1 < segments.Count; i++)
			{
				if (segments[i].p2.NearEqual(segments[i + 1].p1, dlz))
				{
					DoubleLinkWallSegments(segments[i], segments[i + 1]);
				}
			}
		}

		/// <summary>
		/// Takes out of segments the pieces lying inside wall's outline (their midpoint strictly
		/// inside); with keepInside, the pieces outside are taken out instead.
		/// </summary>
		private static void SplitWallWithSegments(BaseWall wall, WallSegmentList segments, bool keepInside)
		{
			for (int i = segments.Count - 1; i >= 0; i--)
			{
				Vector2 mid = Vector2.MidPoint(segments[i].p1, segments[i].p2);
				bool inside = wall.TopViewEdgesIntersected.IsPointInside(mid, false, false);
				if (inside != keepInside)
				{
					segments.RemoveAt(i);
				}
			}
		}

		/// <summary>
		/// Trims the long sides of wall against other: each side is split where other's outline
		/// crosses it, the pieces inside other are dropped and the rest relinked.
		/// </summary>
		private static void EliminateIntersection(BaseWall wall, BaseWall other)
		{
			Poly2 outline = other.TopViewEdgesIntersected;
			for (int side = 0; side < 4; side += 2)
			{
				WallSegmentList segments = wall.WallSides[side].Segments;
				if (segments.Count == 0)
				{
					continue;
				}
				WallSegmentList pieces = segments.Copy();
				for (int i = 0; i < outline.PointCount; i++)
				{
					IntersectAndSplit(pieces, new Line2(outline[i], outline[(i + 1) % outline.PointCount]));
				}
				SplitWallWithSegments(other, pieces, false);
				RemoveDuplicateAndZeroLengthSegments(pieces);
				// A side wholly inside the other wall is kept, so the wall keeps its outline.
				if (pieces.Count == 0)
				{
					continue;
				}
				WallSegment first = segments[0];
				WallSegment last = segments[segments.Count - 1];
				segments.Clear();
				foreach (WallSegment piece in pieces)
				{
					piece.WallSide = wall.WallSides[side];
					segments.Add(piece);
				}
				OrganizeWallSegmentList(segments);
				if ((object)first.Previous != (object)first && segments[0].p1.NearEqual(first.p1, dlz))
				{
					DoubleLinkWallSegments(first.Previous, segments[0]);
				}
				if ((object)last.Next != (object)last && segments[segments.Count - 1].p2.NearEqual(last.p2, dlz))
				{
					DoubleLinkWallSegments(segments[segments.Count - 1], last.Next);
				}
			}
			wall.BuildEdgesFromSegments(false);
		}

		private static void dpm(BaseWall wall, BaseWall other)
		{
			EliminateIntersection(wall, other);
		}

		/// <summary>
		/// The wall met in its middle (through) is opened where the end of the other wall meets
		/// it: a T join.
		/// </summary>
		private static void SplitOneLineSideToTwoWall(BaseWall through, IntersectionLocation throughLocation, BaseWall ending, IntersectionLocation endingLocation)
		{
			CheckBeginningToMidConnection(ending, endingLocation, through, throughLocation);
		}

		/// <summary>
		/// Splits the end face of wall at location in the middle, so that two walls can join the
		/// two halves.
		/// </summary>
		private static void SplitAdjacentWallWithTwoWalls(BaseWall wall, IntersectionLocation location)
		{
			if (location != IntersectionLocation.Beginning && location != IntersectionLocation.End)
			{
				return;
			}
			WallSegment cap = GetNextWallSegment(wall, location == IntersectionLocation.Beginning ? 3 : 1, true);
			if (cap == null || wall.WallSides[(int)cap.WallSide.Location].Segments.Count != 1)
			{
				return;
			}
			CreateEdgeSplitterSegment(cap, Vector2.MidPoint(cap.p1, cap.p2), true);
		}

		#endregion

		#region Locations

		private static IntersectionLocation FindIntersectionLocation(BaseWall wall, BaseWall other)
		{
			return GetIntersectionLocation(wall, other);
		}

		private static IntersectionLocation FindIntersectionLocationInList(BaseWall wall, BaseWall other, BaseObjectCollList walls, bool titleOnly)
		{
			return GetIntersectionLocationW1W2(wall, other, walls, titleOnly);
		}

		/// <summary>
		/// The end of wall seen from other: where the centre lines (or other's beginning face)
		/// meet wall's centre line.
		/// </summary>
		private static IntersectionLocation FindReverseLocation(BaseWall wall, BaseWall other)
		{
			return GetCenterLineLocation(wall, other);
		}

		private static IntersectionLocation RelativeLocationOfInterSection(BaseWall wall, BaseWall other)
		{
			return GetCenterLineLocation(wall, other);
		}

		/// <summary>
		/// The end of wall nearer to other's centre line.
		/// </summary>
		private static IntersectionLocation FindNearestIntersectionLocation(BaseWall wall, BaseWall other)
		{
			Line2 otherLine = new Line2(other.CenterLine);
			if (Util.NearZero(otherLine.Length))
			{
				return IntersectionLocation.None;
			}
			double toBeginning = DistanceToSegment(new Vector2(wall.CenterLine.p1), otherLine);
			double toEnd = DistanceToSegment(new Vector2(wall.CenterLine.p2), otherLine);
			return toBeginning <= toEnd ? IntersectionLocation.Beginning : IntersectionLocation.End;
		}

		private static bool HasOtherWallAtLocation(BaseWall wall, IntersectionLocation location, BaseObjectCollList walls)
		{
			return HasUnlistedIntersection(wall, location, walls);
		}

		/// <summary>
		/// Joins wall again with other, other meeting wall at location.
		/// </summary>
		private static void InterceptWallWithList(BaseWall wall, BaseWall other, IntersectionLocation location, bool alsoNeighbours)
		{
			IntersectionLocation wallLocation = GetIntersectionLocationW1W2(wall, other);
			if (ManageWallIntersection(other, location, wall, wallLocation))
			{
				wall.BuildEdgesFromSegments(false);
				other.BuildEdgesFromSegments(false);
			}
			if (alsoNeighbours)
			{
				CheckEndPoints(wall);
			}
		}

		private static bool FindSegmentIntersectWall_DivideRoomWall(BaseWall wall, IntersectionLocation location, BaseWall divider, IntersectionLocation dividerLocation)
		{
			return ConnectDivideRoomWallEnd(wall, location, divider, dividerLocation);
		}

		private static bool FindSegmentIntersectWall_DivideRoomWall_DivideRoomWall(BaseWall wall1, IntersectionLocation location1, BaseWall wall2, IntersectionLocation location2)
		{
			return SplitCrossingDividingWalls(wall1, location1, wall2, location2);
		}

		private static bool SplitDividingWalls(BaseWall wall1, IntersectionLocation location1, BaseWall wall2, IntersectionLocation location2)
		{
			return SplitCrossingDividingWalls(wall1, location1, wall2, location2);
		}

		private static BaseWall GetNextWall(BaseWall wall, IntersectionLocation location, BaseObjectCollList walls, BaseObjectCollList visited, bool byAngle)
		{
			return FindNextWallByAngle(wall, location, walls, visited, byAngle);
		}

		#endregion

		#region Strips (long sides 0 and 2)

		/// <summary>
		/// Finds the long sides k of wall and l of other whose end segments cross; false when no
		/// pair crosses. With rebuild, the outlines of both walls are taken again from their
		/// segments first.
		/// </summary>
		private static bool DetermineIntersectionAndRepositionSegments(BaseWall wall, BaseWall other, out int k, out int l, bool rebuild)
		{
			if (rebuild)
			{
				wall.BuildEdgesFromSegments(false);
				other.BuildEdgesFromSegments(false);
			}
			for (k = 0; k < 4; k += 2)
			{
				for (l = 0; l < 4; l += 2)
				{
					foreach (WallSegment a in wall.WallSides[k].Segments)
					{
						foreach (WallSegment b in other.WallSides[l].Segments)
						{
							if (Intersection2.IntersectionTwoLines(a, b).Type == Intersection2.LineIntersectionType.InsideBoth)
							{
								return true;
							}
						}
					}
				}
			}
			k = -1;
			l = -1;
			return false;
		}

		/// <summary>
		/// The crossing segments of strip k of wall and strip l of other; atStartFirst and
		/// atStartSecond tell whether each is its side's first segment.
		/// </summary>
		private static void GetWallSegmentsAndOderFromStripCombination(BaseWall wall, BaseWall other, int k, int l, out WallSegment first, out WallSegment second, out bool atStartFirst, out bool atStartSecond)
		{
			first = GetNextWallSegment(wall, k, true);
			second = GetNextWallSegment(other, l, true);
			foreach (WallSegment a in wall.WallSides[k].Segments)
			{
				foreach (WallSegment b in other.WallSides[l].Segments)
				{
					if (Intersection2.IntersectionTwoLines(a, b).Type == Intersection2.LineIntersectionType.InsideBoth)
					{
						first = a;
						second = b;
					}
				}
			}
			atStartFirst = (object)first == (object)wall.WallSides[k].FirstSegment;
			atStartSecond = (object)second == (object)other.WallSides[l].FirstSegment;
		}

		/// <summary>
		/// Takes the outline of wall again from its segments and lists it with the changed bodies.
		/// </summary>
		private static void ForceIntersectionActual(BaseWall wall, BaseObjectCollList bodies)
		{
			wall.BuildEdgesFromSegments(false);
			if (bodies != null)
			{
				AddWallToBaseObjectCollList(wall, bodies);
			}
		}

		#endregion
	}
}
