/*
 * Decides where along a wall another wall meets it, as Beginning, End, Between or None, and
 * reshapes the wall's side segments and inner polygon to match. A location can come from three
 * sources: a lookup in the wall's stored intersection records, an intersection of the two center
 * lines, or collinearity tests between the long edges of the two intersected top-view outlines.
 * AdjustWallSides takes such a location and either hands it to dny or merges each merged side's
 * segments into one. DiffersFromNeighbours compares how one neighbour relates to the wall against
 * the rest of a wall list, using the dlz tolerance for its direction tests. Every helper is static
 * and changes nothing but the walls passed in.
 */
using System;
using Torvolio.CaltaRa.Elements.Floor;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu;

namespace Torvolio.CaltaRa.Elements.Wall;

public sealed partial class WallIntersector
{

	/// <summary>
	/// Any location other than Between goes to dny unchanged. Between only has an effect when
	/// mergeSegments is set; otherwise the wall's sides keep their segments exactly as they are.
	/// </summary>
	private static void AdjustWallSides(BaseWall wall, IntersectionLocation location, bool mergeSegments)
	{
		if (location != IntersectionLocation.Between)
		{
			dny(wall, location);
			return;
		}
		if (location == IntersectionLocation.Between & mergeSegments)
		{
			// Only sides 0 and 2 are visited (i = 0, 2). Sides 1 and 3 are never touched here.
			for (int i = 0; i < 4; i += 2)
			{
				if (wall.WallSides[i].Segments.Count == 0)
				{
					continue;
				}
				// A lone segment keeps its geometry and only loses its Reference, so a side with
				// one segment is never rebuilt.
				if (wall.WallSides[i].Segments.Count == 1)
				{
					wall.WallSides[i].Segments[0].Reference = null;
					continue;
				}
				WallSegment wallSegment = wall.WallSides[i].Segments[0];
				WallSegment wallSegment2 = wall.WallSides[i].Segments[wall.WallSides[i].Segments.Count - 1];
				// Both start as the first segment's MatID, and only matID2 reaches the merged
				// segment. When the first and last segments are equal lines, the first segment's
				// material is kept.
				int matID = wallSegment.MatID;
				int matID2 = wallSegment.MatID;
				// When the end segments differ, the merged segment takes the lower MatID of the
				// two. For example, a first segment with MatID 7 and a last with MatID 3 gives
				// matID2 = 3.
				if ((Line2)wallSegment != (Line2)wallSegment2)
				{
					Util.Max(wallSegment.MatID, wallSegment2.MatID);
					matID2 = Util.Min(wallSegment.MatID, wallSegment2.MatID);
				}
				// The merged segment runs from the first segment's start to the last segment's
				// end, bridging everything in between. For example, segments (0,0)-(2,0) and
				// (2,0)-(5,0) become one segment (0,0)-(5,0).
				WallSegment wallSegment3 = new WallSegment(wall.WallSides[i], wallSegment.p1, wallSegment2.p2, matID2);
				// If the merged span has near-zero length, the side keeps its original segments
				// and neither dme call is made.
				if (!Util.NearZero(wallSegment3.Length))
				{
					// The old last segment's successor is read before the list is cleared. dme is
					// then called twice: once with the merged segment and that successor, then
					// with the old first segment's predecessor and the merged segment.
					WallSegment next = wallSegment2.Next;
					dme(wallSegment3, next);
					dme(wallSegment.Previous, wallSegment3);
					// After this step the side holds exactly one segment, the merged one.
					wall.WallSides[i].Segments.Clear();
					wall.WallSides[i].Segments.Add(wallSegment3);
				}
			}
		}
	}

	/// <summary>
	/// Reports whether otherWall falls on the opposite side of a two-way test from every other wall
	/// in walls. For each wall, the test is true when it runs parallel or antiparallel to wall
	/// (within dlz) and its intersected outline contains wall's edge point 0 or 3. It is also true
	/// when its center line crosses wall's center line nearer wall's p1 than p2.
	/// </summary>
	private static bool DiffersFromNeighbours(BaseWall wall, BaseWall otherWall, BaseObjectCollList walls)
	{
		// A list with a single entry returns true before any geometry is computed, whether or not
		// that entry is otherWall.
		if (walls.Count == 1)
		{
			return true;
		}
		bool flag = false;
		bool flag2 = false;
		Vector2 vector = new Vector2(wall.Direction);
		Vector2 other = new Vector2(otherWall.Direction);
		// Direction equality is checked both ways, so a neighbour drawn in the reverse direction
		// still counts as parallel. Points on the outline's boundary count as inside.
		if (vector.NearEqual(other, dlz) || vector.NearEqual(other.Inverted(), dlz))
		{
			if (otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[0], true, true) || otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[3], true, true))
			{
				flag = true;
			}
		}
		// An equal distance to p1 and p2 does not set the flag, because the comparison is strict.
		Intersection2.LineIntersectionResult lineIntersectionResult = Intersection2.IntersectionTwoLines(new Vector2(wall.CenterLine.p1), new Vector2(wall.CenterLine.p2), new Vector2(otherWall.CenterLine.p1), new Vector2(otherWall.CenterLine.p2));
		if (lineIntersectionResult.Hit)
		{
			Vector3 intersectionPoint = new Vector3(lineIntersectionResult.IntersectionPoint);
			if (wall.CenterLine.p1.GetDistanceTo(intersectionPoint) < wall.CenterLine.p2.GetDistanceTo(intersectionPoint))
			{
				flag = true;
			}
		}
		// otherWall itself is skipped. flag2 is reset for each remaining wall, so it only ever
		// reflects the most recent wall tested.
		foreach (IBaseObject item in walls)
		{
			BaseWall baseWall = (BaseWall)item;
			if (baseWall == otherWall)
			{
				continue;
			}
			flag2 = false;
			Vector2 vector2 = new Vector2(baseWall.Direction);
			if (vector.NearEqual(vector2, dlz) || vector.NearEqual(vector2.Inverted(), dlz))
			{
				if (baseWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[0], true, true) || baseWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdges[3], true, true))
				{
					flag2 = true;
				}
			}
			lineIntersectionResult = Intersection2.IntersectionTwoLines(new Vector2(wall.CenterLine.p1), new Vector2(wall.CenterLine.p2), new Vector2(baseWall.CenterLine.p1), new Vector2(baseWall.CenterLine.p2));
			if (lineIntersectionResult.Hit)
			{
				Vector3 intersectionPoint2 = new Vector3(lineIntersectionResult.IntersectionPoint);
				if (wall.CenterLine.p1.GetDistanceTo(intersectionPoint2) < wall.CenterLine.p2.GetDistanceTo(intersectionPoint2))
				{
					flag2 = true;
				}
			}
			// The first wall whose result matches otherWall's ends the search, and the method then
			// returns false.
			if (flag2 == flag)
			{
				break;
			}
		}
		// The method returns true only if no tested wall matched otherWall's result. If every
		// entry in walls is otherWall, flag2 stays false and the result equals flag.
		return !(flag == flag2);
	}

	/// <summary>
	/// Rotates the inner polygon's point order so that its first edge runs in the same direction as
	/// the top-view edge from point 0 to point 1. The cyclic order of the points is preserved.
	/// </summary>
	private static void AlignInnerPoly(BaseWall wall)
	{
		Vector2 vector = wall.TopViewEdges.Points[1].SubtractNormalized(wall.TopViewEdges.Points[0]);
		int num = -1;
		for (int i = 0; i < wall.InnerPoly.PointCount; i++)
		{
			// The last point is paired with point 0 so that the closing edge is also tested. Here
			// NearEqual uses its default tolerance, not dlz.
			if (vector.NearEqual(wall.InnerPoly.Points[((i + 1 >= wall.InnerPoly.PointCount) ? 0 : (i + 1))].SubtractNormalized(wall.InnerPoly.Points[i])))
			{
				num = i;
				break;
			}
		}
		// If no edge matches, or the polygon has no points, it is left unchanged. For example,
		// with 4 points and a match at i = 2, the new order is 2, 3, 0, 1.
		if (num >= 0)
		{
			Poly2 poly = new Poly2();
			for (int j = 0; j < wall.InnerPoly.PointCount; j++)
			{
				poly.Points.Add(wall.InnerPoly.Points[num]);
				if (++num >= wall.InnerPoly.PointCount)
				{
					num = 0;
				}
			}
			wall.InnerPoly.Points.Clear();
			wall.InnerPoly.CopyValuesFrom(poly);
		}
	}

	/// <summary>
	/// Scans the wall's stored intersection records for the first one whose WallGuid equals other's
	/// ObjectGuid. None is returned when no record matches, and on duplicates the earliest record
	/// wins.
	/// </summary>
	private static IntersectionLocation GetStoredLocation(BaseWall wall, BaseWall other)
	{
		foreach (IntersectionWall intersectedWall in wall.intersectedWalls)
		{
			if (intersectedWall.WallGuid == other.ObjectGuid)
			{
				return intersectedWall.Location;
			}
		}
		return IntersectionLocation.None;
	}

	/// <summary>
	/// Classifies which end of wall the other wall meets, using 2D center lines. Ties in distance
	/// resolve to Beginning.
	/// </summary>
	private static IntersectionLocation GetCenterLineLocation(BaseWall wall, BaseWall other)
	{
		// For a DivideRoomWall, the other wall's center-line midpoint decides instead, so this
		// branch never returns None.
		if (wall is DivideRoomWall)
		{
			Vector3 vector = other.CenterLine.p1.MidPoint(other.CenterLine.p2);
			double distanceTo = wall.CenterLine.p1.GetDistanceTo(vector);
			double distanceTo2 = wall.CenterLine.p2.GetDistanceTo(vector);
			if (distanceTo <= distanceTo2)
			{
				return IntersectionLocation.Beginning;
			}
			return IntersectionLocation.End;
		}
		Line2 line = new Line2(wall.CenterLine);
		Line2 line2 = new Line2(other.CenterLine);
		// For example, a wall from (0,0) to (10,0) hit at (3,0) measures 3 from p1 and 7 from p2,
		// which gives Beginning.
		Intersection2.LineIntersectionResult lineIntersectionResult = Intersection2.IntersectionTwoLines(line, line2);
		if (lineIntersectionResult.Hit)
		{
			double distanceTo3 = line.p1.GetDistanceTo(lineIntersectionResult.IntersectionPoint);
			double distanceTo4 = line.p2.GetDistanceTo(lineIntersectionResult.IntersectionPoint);
			if (distanceTo3 <= distanceTo4)
			{
				return IntersectionLocation.Beginning;
			}
			return IntersectionLocation.End;
		}
		// When the center lines do not hit, the other wall's outline edge from point 3 to point 0
		// is tried instead. If that also misses, the result is None.
		line2 = new Line2(other.TopViewEdges[3], other.TopViewEdges[0]);
		lineIntersectionResult = Intersection2.IntersectionTwoLines(line, line2);
		if (lineIntersectionResult.Hit)
		{
			double distanceTo5 = line.p1.GetDistanceTo(lineIntersectionResult.IntersectionPoint);
			double distanceTo6 = line.p2.GetDistanceTo(lineIntersectionResult.IntersectionPoint);
			if (distanceTo5 <= distanceTo6)
			{
				return IntersectionLocation.Beginning;
			}
			return IntersectionLocation.End;
		}
		return IntersectionLocation.None;
	}

	/// <summary>
	/// Works on the long edges 0-1 and 2-3 of both intersected outlines. Four blocks each start
	/// from one collinear pairing of a wall edge with an other edge. Inside a block the remaining
	/// pairings are tested in order, and the first decisive result returns. If nothing decides,
	/// Between is returned.
	/// </summary>
	private static IntersectionLocation GetEdgeLocation(BaseWall wall, BaseWall other)
	{
		Intersection2.LineIntersectionResult lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], other.TopViewEdgesIntersected[0], other.TopViewEdgesIntersected[1]);
		// Block one: wall edge 0-1 is collinear with other edge 0-1. The collinear intersection
		// point is kept and used for the later midpoint comparisons.
		if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear)
		{
			Vector2 intersectionPoint = lineIntersectionResult.IntersectionPoint;
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
			if (lineIntersectionResult.Hit)
			{
				// Collinear or LinesIntersectInfinitely counts as Between for this pairing,
				// whereas the wall 2-3 with other 0-1 pairing below accepts
				// LinesIntersectInfinitelyReversed instead.
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitely)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					// The stored collinear point is compared with half the length of wall edge
					// 0-1. For example, with an edge of length 6, a point 2 from vertex 0 gives
					// Beginning and a point 4 away gives End.
					double num = wall.TopViewEdgesIntersected[0].GetDistanceTo(wall.TopViewEdgesIntersected[1]) / 2.0;
					double distanceTo = wall.TopViewEdgesIntersected[0].GetDistanceTo(intersectionPoint);
					if (distanceTo <= num)
					{
						return IntersectionLocation.Beginning;
					}
					if (distanceTo > num)
					{
						return IntersectionLocation.End;
					}
				}
			}
			// The second test pairs wall edge 2-3 with other edge 0-1, but it still measures the
			// stored point along wall edge 0-1.
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[0], other.TopViewEdgesIntersected[1]);
			if (lineIntersectionResult.Hit)
			{
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					double num2 = wall.TopViewEdgesIntersected[0].GetDistanceTo(wall.TopViewEdgesIntersected[1]) / 2.0;
					double distanceTo2 = wall.TopViewEdgesIntersected[0].GetDistanceTo(intersectionPoint);
					if (distanceTo2 <= num2)
					{
						return IntersectionLocation.Beginning;
					}
					if (distanceTo2 > num2)
					{
						return IntersectionLocation.End;
					}
				}
			}
			// The same pairing is intersected again. A reversed-infinite hit gives Between, and a
			// single-point hit is settled by which way the hit lies from other's vertex 0.
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[0], other.TopViewEdgesIntersected[1]);
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
			{
				return IntersectionLocation.Between;
			}
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
			{
				// If the hit lies in the direction from other's vertex 0 toward vertex 1, the
				// result is End; otherwise it is Beginning.
				Vector2 vector = other.TopViewEdgesIntersected[1].SubtractNormalized(other.TopViewEdgesIntersected[0]);
				Vector2 vector2 = lineIntersectionResult.IntersectionPoint.SubtractNormalized(other.TopViewEdgesIntersected[0]);
				if (vector.NearEqual(vector2))
				{
					return IntersectionLocation.End;
				}
				return IntersectionLocation.Beginning;
			}
		}
		// Block two: wall edge 2-3 is collinear with other edge 0-1. Distances here are measured
		// from vertex 2, and the mapping is inverted, so being near vertex 2 gives End.
		lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[0], other.TopViewEdgesIntersected[1]);
		if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear)
		{
			Vector2 intersectionPoint = lineIntersectionResult.IntersectionPoint;
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
			if (lineIntersectionResult.Hit)
			{
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitely)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					// For example, with edge 2-3 of length 6, a stored point 2 from vertex 2 gives
					// End and a point 4 away gives Beginning.
					double num3 = wall.TopViewEdgesIntersected[2].GetDistanceTo(wall.TopViewEdgesIntersected[3]) / 2.0;
					double distanceTo3 = wall.TopViewEdgesIntersected[2].GetDistanceTo(intersectionPoint);
					if (distanceTo3 <= num3)
					{
						return IntersectionLocation.End;
					}
					if (distanceTo3 > num3)
					{
						return IntersectionLocation.Beginning;
					}
				}
			}
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], other.TopViewEdgesIntersected[0], other.TopViewEdgesIntersected[1]);
			if (lineIntersectionResult.Hit)
			{
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					double num4 = wall.TopViewEdgesIntersected[2].GetDistanceTo(wall.TopViewEdgesIntersected[3]) / 2.0;
					double distanceTo4 = wall.TopViewEdgesIntersected[2].GetDistanceTo(intersectionPoint);
					if (distanceTo4 <= num4)
					{
						return IntersectionLocation.End;
					}
					if (distanceTo4 > num4)
					{
						return IntersectionLocation.Beginning;
					}
				}
			}
			// No new intersection is computed here; the wall 0-1 with other 0-1 result from above
			// is reused.
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
			{
				return IntersectionLocation.Between;
			}
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
			{
				Vector2 vector3 = other.TopViewEdgesIntersected[1].SubtractNormalized(other.TopViewEdgesIntersected[0]);
				Vector2 vector4 = lineIntersectionResult.IntersectionPoint.SubtractNormalized(other.TopViewEdgesIntersected[0]);
				if (vector3.NearEqual(vector4))
				{
					return IntersectionLocation.End;
				}
				return IntersectionLocation.Beginning;
			}
		}
		// Block three: wall edge 0-1 is collinear with other edge 2-3. The midpoint mapping is as
		// in block one, with near vertex 0 giving Beginning.
		lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
		if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear)
		{
			Vector2 intersectionPoint = lineIntersectionResult.IntersectionPoint;
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], other.TopViewEdgesIntersected[0], other.TopViewEdgesIntersected[1]);
			if (lineIntersectionResult.Hit)
			{
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitely)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					double num5 = wall.TopViewEdgesIntersected[0].GetDistanceTo(wall.TopViewEdgesIntersected[1]) / 2.0;
					double distanceTo5 = wall.TopViewEdgesIntersected[0].GetDistanceTo(intersectionPoint);
					if (distanceTo5 <= num5)
					{
						return IntersectionLocation.Beginning;
					}
					if (distanceTo5 > num5)
					{
						return IntersectionLocation.End;
					}
				}
			}
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
			if (lineIntersectionResult.Hit)
			{
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					double num6 = wall.TopViewEdgesIntersected[0].GetDistanceTo(wall.TopViewEdgesIntersected[1]) / 2.0;
					double distanceTo6 = wall.TopViewEdgesIntersected[0].GetDistanceTo(intersectionPoint);
					if (distanceTo6 <= num6)
					{
						return IntersectionLocation.Beginning;
					}
					if (distanceTo6 > num6)
					{
						return IntersectionLocation.End;
					}
				}
			}
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
			{
				return IntersectionLocation.Between;
			}
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
			{
				// The direction is tested along other's edge from vertex 2 to vertex 3, and the
				// mapping is inverted: a hit ahead of vertex 2 gives Beginning.
				Vector2 vector5 = other.TopViewEdgesIntersected[3].SubtractNormalized(other.TopViewEdgesIntersected[2]);
				Vector2 vector6 = lineIntersectionResult.IntersectionPoint.SubtractNormalized(other.TopViewEdgesIntersected[2]);
				if (vector5.NearEqual(vector6))
				{
					return IntersectionLocation.Beginning;
				}
				return IntersectionLocation.End;
			}
		}
		// Block four: wall edge 2-3 is collinear with other edge 2-3. It uses block two's inverted
		// midpoint mapping and block three's inverted direction test.
		lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
		if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear)
		{
			Vector2 intersectionPoint = lineIntersectionResult.IntersectionPoint;
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
			if (lineIntersectionResult.Hit)
			{
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitely)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					double num7 = wall.TopViewEdgesIntersected[2].GetDistanceTo(wall.TopViewEdgesIntersected[3]) / 2.0;
					double distanceTo7 = wall.TopViewEdgesIntersected[2].GetDistanceTo(intersectionPoint);
					if (distanceTo7 <= num7)
					{
						return IntersectionLocation.End;
					}
					if (distanceTo7 > num7)
					{
						return IntersectionLocation.Beginning;
					}
				}
			}
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
			if (lineIntersectionResult.Hit)
			{
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesCollinear || lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
				{
					return IntersectionLocation.Between;
				}
				if (lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
				{
					double num8 = wall.TopViewEdgesIntersected[2].GetDistanceTo(wall.TopViewEdgesIntersected[3]) / 2.0;
					double distanceTo8 = wall.TopViewEdgesIntersected[2].GetDistanceTo(intersectionPoint);
					if (distanceTo8 <= num8)
					{
						return IntersectionLocation.End;
					}
					if (distanceTo8 > num8)
					{
						return IntersectionLocation.Beginning;
					}
				}
			}
			lineIntersectionResult = Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], other.TopViewEdgesIntersected[2], other.TopViewEdgesIntersected[3]);
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectInfinitelyReversed)
			{
				return IntersectionLocation.Between;
			}
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Intersection2.LineIntersectionType.LinesIntersectAtOnePoint)
			{
				Vector2 vector7 = other.TopViewEdgesIntersected[3].SubtractNormalized(other.TopViewEdgesIntersected[2]);
				Vector2 vector8 = lineIntersectionResult.IntersectionPoint.SubtractNormalized(other.TopViewEdgesIntersected[2]);
				if (vector7.NearEqual(vector8))
				{
					return IntersectionLocation.Beginning;
				}
				return IntersectionLocation.End;
			}
		}
		// When no collinear pairing is found, or no test inside a block decides, the result
		// defaults to Between.
		return IntersectionLocation.Between;
	}
}
