/*
 * Decides whether a wall whose end touches two other walls forms a double-end junction, and if so
 * rewrites side segments of all three walls so they meet at computed crossing points. It first
 * classifies with dof where the walls meet each other. It then checks that both neighbours have a
 * matching corner on the main wall's end line, built from TopViewEdges. Next it tries sixteen
 * corner-pair cases, in fixed order, on the TopViewEdgesIntersected corners. The first case that
 * matches trims segments fetched with dml to points from Intersection2.IntersectionTwoLines,
 * passes each meeting pair to dme, clears one side list of the main wall and returns true. Corners
 * 0 to 3 of both corner arrays are indexed, and when the method returns false no segment has been
 * fetched or changed.
 */
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Wall {
	/// <summary>
	/// 墙体相交的计算.
	/// </summary>
public sealed partial class WallIntersector {
		/// <summary>
		/// wall is the wall whose end is tested, and firstWall and secondWall are its two
		/// neighbours. Their order matters: every shared-corner test reads firstWall's corner
		/// first. The location screen also accepts firstWall at End with secondWall at Beginning,
		/// but rejects firstWall at Beginning with secondWall at End.
		/// </summary>
		private static bool JoinDoubleEndJunction(BaseWall wall, BaseWall firstWall, BaseWall secondWall) 
		{
			// Set only by the location screen below, and it stays false for any location pair that
			// screen does not accept.
			bool result = false;
			Line2 endLine = null;
			// Only a Beginning or End result leads on; Between returns false before any geometry
			// is built.
			IntersectionLocation location = dof(wall, firstWall);
			if (location == IntersectionLocation.Between) {
				return false;
			}
			// At the Beginning the end line joins TopViewEdges corners 0 and 3, and at the End it
			// joins corners 1 and 2. For example, with corners 0 and 3 at (0,200) and (0,0), a
			// neighbour corner at (0,100) counts as lying on endLine.
			if (location == IntersectionLocation.Beginning) {
				endLine = new Line2(wall.TopViewEdges[0], wall.TopViewEdges[3]);
			}
			if (location == IntersectionLocation.End) {
				endLine = new Line2(wall.TopViewEdges[1], wall.TopViewEdges[2]);
			}
			// The reverse view, where each neighbour meets wall, decides which of that neighbour's
			// corners must touch endLine: 0 or 3 for Beginning, 1 or 2 for End.
			IntersectionLocation firstLocation = dof(firstWall, wall);
			IntersectionLocation secondLocation = dof(secondWall, wall);
			switch (firstLocation) {
				case IntersectionLocation.Beginning: {
							// firstWall at Beginning with secondWall at End is rejected here,
							// leaving result false.
							if (secondLocation == IntersectionLocation.End) {
								break;
							}
							if (secondLocation == IntersectionLocation.Beginning) {
								// Both neighbours at their Beginning: each needs corner 0 or 3 on
								// endLine, tested with OnLineSegment and its third argument false.
								if (firstWall.TopViewEdgesIntersected[0].OnLineSegment(endLine.p1, endLine.p2, false) || firstWall.TopViewEdgesIntersected[3].OnLineSegment(endLine.p1, endLine.p2, false)) {
									if (secondWall.TopViewEdgesIntersected[0].OnLineSegment(endLine.p1, endLine.p2, false) || secondWall.TopViewEdgesIntersected[3].OnLineSegment(endLine.p1, endLine.p2, false)) {
										result = true;
									}
								}
							}
							break;
						}
				case IntersectionLocation.End: {
							if (secondLocation == IntersectionLocation.Beginning) {
								// For mixed ends, the first wall must have corner 1 or 2 on
								// endLine and the second wall must have corner 0 or 3 on it. If
								// either wall has no such corner, the junction is rejected.
								if ((!firstWall.TopViewEdgesIntersected[1].OnLineSegment(endLine.p1, endLine.p2, false) && !firstWall.TopViewEdgesIntersected[2].OnLineSegment(endLine.p1, endLine.p2, false)) || (!secondWall.TopViewEdgesIntersected[0].OnLineSegment(endLine.p1, endLine.p2, false) && !secondWall.TopViewEdgesIntersected[3].OnLineSegment(endLine.p1, endLine.p2, false))) {
									break;
								}
								result = true;
								break;
							} else if (secondLocation == IntersectionLocation.End) {
								// Both neighbours at their End: each needs corner 1 or 2 on
								// endLine.
								if (firstWall.TopViewEdgesIntersected[1].OnLineSegment(endLine.p1, endLine.p2, false) || firstWall.TopViewEdgesIntersected[2].OnLineSegment(endLine.p1, endLine.p2, false)) {
									if (secondWall.TopViewEdgesIntersected[1].OnLineSegment(endLine.p1, endLine.p2, false) || secondWall.TopViewEdgesIntersected[2].OnLineSegment(endLine.p1, endLine.p2, false)) {
										result = true;
									}
								}
							}
							break;
						}
				// Any other first location, such as Between, leaves result false.
				default: {
							break;
						}
			}
			// Past this point the location screen has passed. The remaining tests use the
			// TopViewEdgesIntersected corners, not the TopViewEdges used for endLine.
			if (!result) {
				return false;
			}
			// Sixteen cases follow, tried in order, and the first match wins. Each asks whether
			// one corner of firstWall and one of secondWall coincide by NearEqual, and whether
			// that shared point lies on wall's edge from corner 3 to corner 0 or its edge from
			// corner 1 to corner 2. The corner pairs are (2,3), (2,1), (0,3), (0,1), (1,0), (1,2),
			// (3,0) and (3,2), each tried on both edges. Here firstWall corner 2 meets secondWall
			// corner 3 on the 3–0 edge.
			if (firstWall.TopViewEdgesIntersected[2].NearEqual(secondWall.TopViewEdgesIntersected[3]) && firstWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				// The side picks follow one rule in every case. wall always gives sides 0 and 2,
				// with side 0 fetched with true and side 2 with false on the 3–0 edge, and the
				// flags swapped on the 1–2 edge. A neighbour at corner 0 or 1 gives its side 0,
				// and at corner 2 or 3 its side 2; corners 0 and 2 pass true, 1 and 3 pass false.
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 2, true);
				WallSegment secondSide = dml(secondWall, 2, false);
				// Each crossing pairs a segment fetched with true with one fetched with false.
				// Here wall's side 0 meets secondWall's side and wall's side 2 meets firstWall's
				// side.
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				// A segment fetched with true gets its p1 moved to the crossing, and one fetched
				// with false gets its p2, so both segments of a pair now share that point. Only
				// IntersectionPoint is read from each result.
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				// dme always receives the segment whose p2 was moved first and the one whose p1
				// was moved second, so its first argument ends where its second begins.
				dme(secondSide, wallSide0);
				dme(wallSide2, firstSide);
				// A junction on the 3–0 edge clears wall's side 3 segments, and the 1–2 edge cases
				// clear side 1 instead. Returning here skips the later cases even if one of them
				// would also match.
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			// The same corner pair, but on wall's 1–2 edge. The flags on wall's sides swap, so
			// wall's side 0 now crosses firstWall's side rather than secondWall's, and the cleared
			// side is 1.
			if (firstWall.TopViewEdgesIntersected[2].NearEqual(secondWall.TopViewEdgesIntersected[3]) && firstWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 2, true);
				WallSegment secondSide = dml(secondWall, 2, false);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, firstSide);
				dme(secondSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// firstWall corner 2 meets secondWall corner 1, so secondWall gives its side 0 with
			// false. The crossings, moved endpoints and dme order match the (2,3) case on this
			// edge.
			if (firstWall.TopViewEdgesIntersected[2].NearEqual(secondWall.TopViewEdgesIntersected[1]) && firstWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 2, true);
				WallSegment secondSide = dml(secondWall, 0, false);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(secondSide, wallSide0);
				dme(wallSide2, firstSide);
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			if (firstWall.TopViewEdgesIntersected[2].NearEqual(secondWall.TopViewEdgesIntersected[1]) && firstWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 2, true);
				WallSegment secondSide = dml(secondWall, 0, false);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, firstSide);
				dme(secondSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// firstWall is at corner 0 now and gives its side 0 with true. Because corners 0 and 2
			// both pass true, the pairings and dme order are the same as for corner 2.
			if (firstWall.TopViewEdgesIntersected[0].NearEqual(secondWall.TopViewEdgesIntersected[3]) && firstWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 0, true);
				WallSegment secondSide = dml(secondWall, 2, false);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(secondSide, wallSide0);
				dme(wallSide2, firstSide);
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			if (firstWall.TopViewEdgesIntersected[0].NearEqual(secondWall.TopViewEdgesIntersected[3]) && firstWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 0, true);
				WallSegment secondSide = dml(secondWall, 2, false);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, firstSide);
				dme(secondSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// (0,1) on the 3–0 edge: both neighbours give side 0, with true for firstWall and
			// false for secondWall.
			if (firstWall.TopViewEdgesIntersected[0].NearEqual(secondWall.TopViewEdgesIntersected[1]) && firstWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 0, true);
				WallSegment secondSide = dml(secondWall, 0, false);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(secondSide, wallSide0);
				dme(wallSide2, firstSide);
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			if (firstWall.TopViewEdgesIntersected[0].NearEqual(secondWall.TopViewEdgesIntersected[1]) && firstWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 0, true);
				WallSegment secondSide = dml(secondWall, 0, false);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, firstSide);
				dme(secondSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// From here firstWall's corner is 1 or 3, fetched with false, and secondWall's corner
			// is 0 or 2, fetched with true, so the roles flip. On the 3–0 edge wall's side 0 now
			// crosses firstWall's side, firstWall's p2 moves, and dme gets firstSide before
			// wallSide0.
			if (firstWall.TopViewEdgesIntersected[1].NearEqual(secondWall.TopViewEdgesIntersected[0]) && firstWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 0, false);
				WallSegment secondSide = dml(secondWall, 0, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(firstSide, wallSide0);
				dme(wallSide2, secondSide);
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			// On the 1–2 edge with firstWall at corner 1, wall's side 0 crosses secondWall's side,
			// moving secondSide.p1. Wall's side 2 crosses firstWall's side, moving firstSide.p2.
			if (firstWall.TopViewEdgesIntersected[1].NearEqual(secondWall.TopViewEdgesIntersected[0]) && firstWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 0, false);
				WallSegment secondSide = dml(secondWall, 0, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, secondSide);
				dme(firstSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// secondWall at corner 2 gives its side 2 with true; otherwise this is handled like
			// the (1,0) pair.
			if (firstWall.TopViewEdgesIntersected[1].NearEqual(secondWall.TopViewEdgesIntersected[2]) && firstWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 0, false);
				WallSegment secondSide = dml(secondWall, 2, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(firstSide, wallSide0);
				dme(wallSide2, secondSide);
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			if (firstWall.TopViewEdgesIntersected[1].NearEqual(secondWall.TopViewEdgesIntersected[2]) && firstWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 0, false);
				WallSegment secondSide = dml(secondWall, 2, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, secondSide);
				dme(firstSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// firstWall at corner 3 gives its side 2 with false. The pairings and dme order match
			// the corner-1 cases on the same edge.
			if (firstWall.TopViewEdgesIntersected[3].NearEqual(secondWall.TopViewEdgesIntersected[0]) && firstWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 2, false);
				WallSegment secondSide = dml(secondWall, 0, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(firstSide, wallSide0);
				dme(wallSide2, secondSide);
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			if (firstWall.TopViewEdgesIntersected[3].NearEqual(secondWall.TopViewEdgesIntersected[0]) && firstWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 2, false);
				WallSegment secondSide = dml(secondWall, 0, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, secondSide);
				dme(firstSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// (3,2) on the 3–0 edge: both neighbours give side 2, with false for firstWall and
			// true for secondWall.
			if (firstWall.TopViewEdgesIntersected[3].NearEqual(secondWall.TopViewEdgesIntersected[2]) && firstWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[3], wall.TopViewEdgesIntersected[0])) {
				WallSegment wallSide0 = dml(wall, 0, true);
				WallSegment wallSide2 = dml(wall, 2, false);
				WallSegment firstSide = dml(firstWall, 2, false);
				WallSegment secondSide = dml(secondWall, 2, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, firstSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, secondSide);
				wallSide0.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(firstSide, wallSide0);
				dme(wallSide2, secondSide);
				wall.WallSides[3].Segments.Clear();
				return true;
			}
			// The last case, on the 1–2 edge. When several corner pairs coincide on an edge, only
			// the earliest case listed above runs.
			if (firstWall.TopViewEdgesIntersected[3].NearEqual(secondWall.TopViewEdgesIntersected[2]) && firstWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2])) {
				WallSegment wallSide0 = dml(wall, 0, false);
				WallSegment wallSide2 = dml(wall, 2, true);
				WallSegment firstSide = dml(firstWall, 2, false);
				WallSegment secondSide = dml(secondWall, 2, true);
				Intersection2.LineIntersectionResult crossing1 = Intersection2.IntersectionTwoLines(wallSide0, secondSide);
				Intersection2.LineIntersectionResult crossing2 = Intersection2.IntersectionTwoLines(wallSide2, firstSide);
				wallSide0.p2.CopyValuesFrom(crossing1.IntersectionPoint);
				secondSide.p1.CopyValuesFrom(crossing1.IntersectionPoint);
				wallSide2.p1.CopyValuesFrom(crossing2.IntersectionPoint);
				firstSide.p2.CopyValuesFrom(crossing2.IntersectionPoint);
				dme(wallSide0, secondSide);
				dme(firstSide, wallSide2);
				wall.WallSides[1].Segments.Clear();
				return true;
			}
			// The location screen passed, but no corner of firstWall coincides with one of
			// secondWall on either end edge of wall, so nothing was changed.
			return false;
		}

	}
}
