/*
 * Decides whether one end of a wall touches or reaches another wall. The end is either the start
 * edge, between corners 0 and 3 of the wall's four-corner top-view outline, or the end edge,
 * between corners 1 and 2. The method first checks whether the other wall cleanly crosses one of
 * this wall's side edges (0–1 or 2–3); if so, the answer comes from the chosen end edge alone.
 * Otherwise the branch for the chosen end runs in a fixed order: close-contact tests return true,
 * crossing patterns return false, and broader overlap tests return true. Because the first test
 * that fires decides the result, reordering tests changes behaviour, and falling past every test
 * gives false.
 */
using System;

namespace Torvolio.CaltaRa.Elements.Wall
{
	public sealed partial class WallIntersector
	{
		/// <summary>
		/// Returns true when the end of wall selected by atStart counts as connected to otherWall.
		/// Both outlines are indexed 0 to 3. The edges used are 0–1 and 2–3 as sides, 3–0 as the
		/// start edge and 1–2 as the end edge. The arguments are not interchangeable, since only
		/// wall's corners choose which end is tested.
		/// </summary>
		private static bool IsEndConnected(BaseWall wall, BaseWall otherWall, bool atStart)
		{
			// First crossing pattern. Result 1 is otherWall's side 0–1 against wall's side 0–1,
			// and result 2 is otherWall's side 2–3 against the same side of wall.
			Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionResult lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
			Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionResult lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
			// Taken only when both sides of otherWall meet wall's side 0–1 as LineIntersection
			// with Hit set, and neither meeting point is a corner of either outline. A meeting
			// exactly at a corner falls through to the later branches instead. Once inside, this
			// block always returns, so the later tests never run for this pattern.
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !wall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult.IntersectionPoint, true) && !wall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult2.IntersectionPoint, true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult.IntersectionPoint, true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult2.IntersectionPoint, true))
			{
				// Only the end being asked about is examined; the crossing itself settles nothing
				// without it.
				if (atStart)
				{
					// Start edge from corner 0 to corner 3. For a wall with corners (0,0), (10,0),
					// (10,1), (0,1) in index order, this is the segment (0,0)–(0,1).
					Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3]);
					// True when the whole end edge lies along otherWall's side 0–1, with both
					// endpoints tested using the dlz argument. In the example, a side running from
					// (0,-2) to (0,5) holds both (0,0) and (0,1).
					if (line.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz) && line.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz))
					{
						return true;
					}
					// Same whole-edge test against otherWall's opposite side 2–3.
					if (line.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz) && line.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz))
					{
						return true;
					}
					// Failing that, one corner of otherWall lying on the end edge is enough. This
					// call uses the two-argument OnLineSegment, without dlz.
					if (otherWall.TopViewEdgesIntersected[0].OnLineSegment(line.p1, line.p2) || otherWall.TopViewEdgesIntersected[1].OnLineSegment(line.p1, line.p2) || otherWall.TopViewEdgesIntersected[2].OnLineSegment(line.p1, line.p2) || otherWall.TopViewEdgesIntersected[3].OnLineSegment(line.p1, line.p2))
					{
						return true;
					}
					// Here the crossing pattern holds, but the end edge neither rests on a side of
					// otherWall nor holds one of its corners, so the end is not connected.
					return false;
				}
				// End edge from corner 1 to corner 2, run through the same three tests as the
				// start case. In the example rectangle it is (10,0)–(10,1).
				Torvolio.CyMath.Geo2D.Line2 line2 = new Torvolio.CyMath.Geo2D.Line2(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2]);
				if (line2.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz) && line2.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz))
				{
					return true;
				}
				if (line2.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz) && line2.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz))
				{
					return true;
				}
				if (otherWall.TopViewEdgesIntersected[0].OnLineSegment(line2.p1, line2.p2) || otherWall.TopViewEdgesIntersected[1].OnLineSegment(line2.p1, line2.p2) || otherWall.TopViewEdgesIntersected[2].OnLineSegment(line2.p1, line2.p2) || otherWall.TopViewEdgesIntersected[3].OnLineSegment(line2.p1, line2.p2))
				{
					return true;
				}
				return false;
			}
			// Second crossing pattern: otherWall's sides against wall's other side 2–3. It is
			// reached only when the first pattern failed, and it overwrites both results.
			lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
			lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
			// Same conditions as the first pattern. The end-edge tests inside are identical to
			// those above, so a clean crossing of either side of wall leads to the same decision.
			if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !wall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult.IntersectionPoint, true) && !wall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult2.IntersectionPoint, true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult.IntersectionPoint, true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(lineIntersectionResult2.IntersectionPoint, true))
			{
				if (atStart)
				{
					// Start edge 0–3, tested as in the first pattern.
					Torvolio.CyMath.Geo2D.Line2 line3 = new Torvolio.CyMath.Geo2D.Line2(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3]);
					if (line3.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz) && line3.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz))
					{
						return true;
					}
					if (line3.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz) && line3.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz))
					{
						return true;
					}
					if (otherWall.TopViewEdgesIntersected[0].OnLineSegment(line3.p1, line3.p2) || otherWall.TopViewEdgesIntersected[1].OnLineSegment(line3.p1, line3.p2) || otherWall.TopViewEdgesIntersected[2].OnLineSegment(line3.p1, line3.p2) || otherWall.TopViewEdgesIntersected[3].OnLineSegment(line3.p1, line3.p2))
					{
						return true;
					}
					return false;
				}
				// End edge 1–2, tested as in the first pattern.
				Torvolio.CyMath.Geo2D.Line2 line4 = new Torvolio.CyMath.Geo2D.Line2(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2]);
				if (line4.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz) && line4.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], true, WallIntersector.dlz))
				{
					return true;
				}
				if (line4.p1.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz) && line4.p2.OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], true, WallIntersector.dlz))
				{
					return true;
				}
				if (otherWall.TopViewEdgesIntersected[0].OnLineSegment(line4.p1, line4.p2) || otherWall.TopViewEdgesIntersected[1].OnLineSegment(line4.p1, line4.p2) || otherWall.TopViewEdgesIntersected[2].OnLineSegment(line4.p1, line4.p2) || otherWall.TopViewEdgesIntersected[3].OnLineSegment(line4.p1, line4.p2))
				{
					return true;
				}
				return false;
			}
			// From here on, neither side of wall is cleanly crossed by both sides of otherWall.
			// The chosen end is tested directly, moving from close contact through rejecting
			// crossings to overlap.
			if (atStart)
			{
				// A start corner (0 or 3) that coincides with a corner of otherWall counts as
				// connected. This IsPointOfPoly call passes dlz, whereas the crossing tests above
				// pass true.
				if (otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[0], WallIntersector.dlz))
				{
					return true;
				}
				if (otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[3], WallIntersector.dlz))
				{
					return true;
				}
				// Next, either start corner lying on any of otherWall's four edges counts. The
				// edges are visited in the order 0–1, 3–0, 2–3, 1–2, and corner 0 is tried before
				// corner 3 on each. For corner 0 at (0,0) and otherWall's edge 0–1 from (-5,0) to
				// (5,0), the first test returns true.
				if (wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]))
				{
					return true;
				}
				// If a start corner lies inside otherWall, the wall connects when its start edge
				// 3–0 meets otherWall's end edge 1–2 or start edge 3–0. Only Type is checked here,
				// not Hit.
				if (otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0]) || otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3]))
				{
					// Start edge against otherWall's edge 1–2.
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
					// Start edge against otherWall's edge 3–0.
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// With corner 0 inside otherWall, both edges of wall that meet at corner 0 (side
				// 0–1 and start edge 3–0) must meet the same end edge of otherWall, tried as 1–2
				// first and then 3–0.
				if (otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
					// Same pair of wall edges, now against otherWall's edge 3–0.
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]);
					lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// Mirror for corner 3, using the two edges of wall that meet there: side 2–3 and
				// start edge 3–0.
				if (otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
					// Same pair against otherWall's edge 3–0.
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]);
					lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// Tests that rule the connection out. Results 1 and 2 are otherWall's sides 0–1
				// and 2–3 against wall's side 0–1, recomputed because earlier branches replaced
				// them.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				// Skipped when either wall is a DivideRoomWall. For those walls, only the
				// Hit-based rejections further down can return false.
				if (!(wall is DivideRoomWall) && !(otherWall is DivideRoomWall))
				{
					// False when both sides of otherWall cross wall's side. It is also false when
					// one side crosses, the other reports BarallelLineIntersection, and the
					// otherWall corner on the crossing side lies inside wall: corner 0 when side
					// 0–1 crosses, corner 3 when side 2–3 crosses. Only Type is compared, not Hit.
					if ((lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0])) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3])))
					{
						return false;
					}
					// The same three patterns against wall's other side 2–3.
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
					lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
					if ((lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0])) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3])))
					{
						return false;
					}
				}
				// Recomputed because the block above may have overwritten the results with the 2–3
				// versions. These rejections apply to every wall type.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				// Both sides of otherWall cross wall's side 0–1 with Hit set, and neither start
				// corner is a corner of otherWall: false.
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[0], true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[3], true))
				{
					return false;
				}
				// otherWall's side 0–1 parallel, side 2–3 crossing, and otherWall's corner 3
				// inside wall: false. The next test is the mirror case with corner 0.
				if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3]))
				{
					return false;
				}
				if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]))
				{
					return false;
				}
				// The same both-crossing rejection against wall's side 2–3, again unless a start
				// corner is a corner of otherWall.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[0], true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[3], true))
				{
					return false;
				}
				// Wall's side 0–1 against each side of otherWall, with the argument order reversed
				// from the tests above.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
				{
					// When both cross, the connection survives only if wall's corner 0 or 1 lies
					// on one of otherWall's sides; otherwise the result is false.
					if (!(wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]) || wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]) || wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]) || wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1])))
					{
						return false;
					}
				}
				// From here on, overlap tests return true. A start corner is tested as inside
				// otherWall, with both extra IsPointInside flags set.
				if (otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0], true, true) || otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3], true, true))
				{
					return true;
				}
				// Any corner of otherWall, taken from its full Points list, that lies on the start
				// edge.
				foreach (Torvolio.CyMath.Vector2 item in otherWall.TopViewEdgesIntersected.Points)
				{
					if (item.OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0]))
					{
						return true;
					}
				}
				// Start edge meeting otherWall's start edge 0–3 with Hit set.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
				{
					return true;
				}
				// Start edge meeting otherWall's end edge 1–2 with Hit set.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
				{
					return true;
				}
				// Each of the four tests below needs a corner of otherWall inside wall while a
				// given start corner lies outside otherWall. It then intersects the start edge
				// with the end edge of otherWall that holds that corner: corners 0 and 3 use edge
				// 0–3, and corners 1 and 2 use edge 1–2.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// otherWall's corner 1 inside wall while wall's corner 0 is outside otherWall.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// otherWall's corner 2 inside wall while wall's corner 3 is outside otherWall.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// otherWall's corner 3 inside wall while wall's corner 0 is outside otherWall.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// When a whole end edge of otherWall lies inside wall (corners 0 and 3, or corners
				// 1 and 2), the start edge must cross both sides of otherWall for a connection.
				if ((wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]) && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3])) || (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1]) && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2])))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						// Second side 2–3, checked only after side 0–1 has crossed.
						lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]);
						if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
						{
							return true;
						}
					}
				}
			}
			else
			{
				// End case: the same sequence for corners 1 and 2 and end edge 1–2. Some tests
				// differ from the start case, as noted below. The first two tests check whether an
				// end corner coincides with a corner of otherWall, using dlz.
				if (otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[1], WallIntersector.dlz))
				{
					return true;
				}
				if (otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[2], WallIntersector.dlz))
				{
					return true;
				}
				// Corner 1 or 2 on any edge of otherWall, in the same edge order as the start
				// case.
				if (wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]))
				{
					return true;
				}
				if (wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]))
				{
					return true;
				}
				// A corner inside otherWall connects when the end edge 1–2 meets otherWall's edge
				// 1–2 or 3–0. Unlike the start case, no per-corner test with two wall edges
				// follows.
				if (otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1]) || otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0]);
					if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// Same rejection patterns as the start case, skipped for DivideRoomWall. Here the
				// inside tests use otherWall's corner 1 when side 0–1 crosses and corner 2 when
				// side 2–3 crosses, instead of corners 0 and 3.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				if (!(wall is DivideRoomWall) && !(otherWall is DivideRoomWall))
				{
					if ((lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1])) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2])))
					{
						return false;
					}
					// The same patterns against wall's side 2–3.
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
					lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
					if ((lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1])) || (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2])))
					{
						return false;
					}
				}
				// Recomputed for the same reason as in the start case. The corners that must not
				// be corners of otherWall are now 1 and 2.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[1], true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[2], true))
				{
					return false;
				}
				// otherWall's side 0–1 parallel with corner 2 inside wall, then the mirror case
				// with side 2–3 parallel and corner 1 inside wall.
				if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2]))
				{
					return false;
				}
				if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1]))
				{
					return false;
				}
				// Wall's side 2–3 against otherWall's sides, with wall first in the argument
				// order. After the both-crossing rejection, the two single-parallel tests reject
				// when the otherWall corner is not inside wall, the opposite of the tests just
				// above.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3], otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[1], true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[2], true))
				{
					return false;
				}
				// Parallel side 0–1, crossing side 2–3, and otherWall's corner 3 outside wall:
				// false.
				if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3]))
				{
					return false;
				}
				// Crossing side 0–1, parallel side 2–3, and otherWall's corner 0 outside wall:
				// false.
				if (lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.BarallelLineIntersection && !wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]))
				{
					return false;
				}
				// otherWall's sides against wall's side 2–3 in the original argument order. The
				// next test reuses these results.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
				lineIntersectionResult2 = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[1], true) && !otherWall.TopViewEdgesIntersected.IsPointOfPoly(wall.TopViewEdgesIntersected[2], true))
				{
					return false;
				}
				// When both cross, the result is false unless wall's corner 2 or 3 lies on a side
				// of otherWall. The start case uses wall's side 0–1 and corners 0 and 1 at this
				// point.
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection && lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
				{
					if (!(wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]) || wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]) || wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]) || wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1])))
					{
						return false;
					}
				}
				// Overlap tests returning true, as in the start case. First, an end corner inside
				// otherWall with both flags set.
				if (otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1], true, true) || otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2], true, true))
				{
					return true;
				}
				// Any corner of otherWall lying on the end edge.
				foreach (Torvolio.CyMath.Vector2 item2 in otherWall.TopViewEdgesIntersected.Points)
				{
					if (item2.OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2]))
					{
						return true;
					}
				}
				// Only otherWall's edge 0–3 is tried here; the start case also tries edge 1–2 at
				// this point.
				lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3]);
				if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
				{
					return true;
				}
				// Four corner-inside tests in the start case's pattern, but with different edge
				// pairings. otherWall's corner 0 uses its edge 0–3, while corners 1, 2 and 3 all
				// use edge 1–2. Each also needs the named end corner of wall to lie outside
				// otherWall.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// otherWall's corner 1 inside wall while wall's corner 2 is outside otherWall.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// otherWall's corner 2 inside wall while wall's corner 1 is outside otherWall.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// otherWall's corner 3 inside wall while wall's corner 2 is outside otherWall.
				if (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3]) && !otherWall.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2]))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						return true;
					}
				}
				// When a whole end edge of otherWall lies inside wall, the end edge 1–2 must cross
				// both sides of otherWall.
				if ((wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[0]) && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[3])) || (wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[1]) && wall.TopViewEdgesIntersected.IsPointInside(otherWall.TopViewEdgesIntersected[2])))
				{
					lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[1]);
					if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
					{
						lineIntersectionResult = Torvolio.CyMath.Geo2D.Intersection2.IntersectionTwoLines(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[2], otherWall.TopViewEdgesIntersected[3]);
						if (lineIntersectionResult.Hit && lineIntersectionResult.Type == Torvolio.CyMath.Geo2D.Intersection2.LineIntersectionType.LineIntersection)
						{
							return true;
						}
					}
				}
			}
			// Reached when no test in the chosen branch returned, so the end is not connected.
			return false;
		}
	}
}
