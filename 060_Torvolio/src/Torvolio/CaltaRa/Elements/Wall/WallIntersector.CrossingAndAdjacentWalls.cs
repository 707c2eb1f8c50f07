/*
 * Resolves how two walls meet in plan by cutting their side segments where they cross, relinking
 * each segment's Previous/Next neighbours, and rebuilding each wall's edges from those segments.
 * IntersectWalls(wall1, wall2) picks the case from where each wall meets the other: crossing
 * dividing walls, a T-junction between ordinary walls, or a general split of sides 0 and 2.
 * Adjacent walls are split at the ends where they touch a given wall. The next wall around a
 * junction is chosen by smallest counter-clockwise turn, and JoinSegmentsAtCorner links two walls'
 * side segments, adding an end-cap segment on the side it picks.
 */
namespace Torvolio.CaltaRa.Elements.Wall
{
	using System;
	using System.Linq;
	
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Collections;
	
	using Torvolio.PrilaZo;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	
	public sealed partial class WallIntersector {
		
		/// <summary>
		/// Handles two walls whose centre lines cross in both walls' interiors, when at least one
		/// is a DivideRoomWall. On success, the segment made from each of the four nearest side
		/// segments (sides 0 and 2 of both walls) is linked to a segment of the other wall, and
		/// both walls' edges are rebuilt. Returns false, changing nothing, when a precondition
		/// fails or a nearest segment is missing.
		/// </summary>
		static bool SplitCrossingDividingWalls (BaseWall wall1, IntersectionLocation loc1, BaseWall wall2, IntersectionLocation loc2) {
			var divide1 = wall1 as DivideRoomWall;
			var divide2 = wall2 as DivideRoomWall;
			
			if(divide1 == null && divide2 == null)return false;
			
			if(loc1 != IntersectionLocation.Between || loc2 != IntersectionLocation.Between)return false;
			
			Line2 cl1 = new Line2(wall1.CenterLine.p1.x, wall1.CenterLine.p1.y, wall1.CenterLine.p2.x, wall1.CenterLine.p2.y);
			Line2 cl2 = new Line2(wall2.CenterLine.p1.x, wall2.CenterLine.p1.y, wall2.CenterLine.p2.x, wall2.CenterLine.p2.y);
			var intersect = Intersection2.IntersectionTwoLines(cl1, cl2);
			// Only a true crossing qualifies; a miss or any other intersection type leaves the
			// walls for the caller's other cases.
			if(!intersect.Hit || intersect.Type != Intersection2.LineIntersectionType.Cross)return false;

			// Side 0 and side 2 are the two long faces; the search uses the crossing point, not a
			// wall end.
			var w1LeftSeg = FindTheNearestSegment(wall1, 0, intersect.IntersectionPoint, false);
			var w1RightSeg = FindTheNearestSegment(wall1, 2, intersect.IntersectionPoint, false);
			
			var w2LeftSeg  = FindTheNearestSegment(wall2, 0, intersect.IntersectionPoint, false);
			var w2RightSeg  = FindTheNearestSegment(wall2, 2, intersect.IntersectionPoint, false);

			if(w1LeftSeg == null || w1RightSeg == null || w2LeftSeg == null || w2RightSeg == null)return false;

			// Each direction is the reversed unit direction of its segment, pointing from p2 back
			// towards p1.
			var w1LeftDir = w1LeftSeg.p2.SubtractNormalized(w1LeftSeg.p1).Inverted();
			var w1RightDir = w1RightSeg.p2.SubtractNormalized(w1RightSeg.p1).Inverted();
			var w2LeftDir = w2LeftSeg.p2.SubtractNormalized(w2LeftSeg.p1).Inverted();
			var w2RightDir = w2RightSeg.p2.SubtractNormalized(w2RightSeg.p1).Inverted();
			
			// Probe points 0.1 units from the crossing along those reversed directions show which
			// side of the other wall each segment leaves on.
			Vector2 w1Left = intersect.IntersectionPoint.AddedToPoint(0.1,w1LeftDir);
			Vector2 w1Right = intersect.IntersectionPoint.AddedToPoint(0.1,w1RightDir);
			Vector2 w2Left = intersect.IntersectionPoint.AddedToPoint(0.1,w2LeftDir);
			Vector2 w2Right = intersect.IntersectionPoint.AddedToPoint(0.1,w2RightDir);
			
			WallSegment w1LeftSegNew = CreateEdgeSplitterSegment(w1LeftSeg,intersect.IntersectionPoint,true);
			WallSegment w1RightSegNew = CreateEdgeSplitterSegment(w1RightSeg, intersect.IntersectionPoint,true);
			WallSegment w2LeftSegNew = CreateEdgeSplitterSegment(w2LeftSeg,intersect.IntersectionPoint,true);
			WallSegment w2RightSegNew = CreateEdgeSplitterSegment(w2RightSeg, intersect.IntersectionPoint,true);
			
			// If the probe lies left of the other wall's side-0 segment, the new segment links to
			// its side-2 segment instead. The same test, with wall roles swapped, is repeated for
			// all four new segments.
			WallSegment seg = w2LeftSeg;
			if(w1Left.OnLeftSide(seg.p1, seg.p2))seg = w2RightSeg;
			ConnectTwoSegments(w1LeftSegNew, seg);
			seg = w2LeftSeg;
			if(w1Right.OnLeftSide(seg.p1, seg.p2))seg = w2RightSeg;
			ConnectTwoSegments(w1RightSegNew, seg);
			seg = w1LeftSeg;
			if(w2Left.OnLeftSide(seg.p1, seg.p2))seg = w1RightSeg;
			ConnectTwoSegments(w2LeftSegNew, seg);
			seg = w1LeftSeg;
			if(w2Right.OnLeftSide(seg.p1, seg.p2))seg = w1RightSeg;
			ConnectTwoSegments(w2RightSegNew, seg);
			
			// Edges are rebuilt only after all four links exist, so each rebuild sees a consistent
			// neighbour chain.
			wall1.BuildEdgesFromSegments(false);
			wall2.BuildEdgesFromSegments(false);
			
			return true;
		}
		/// <summary>
		/// General split over all four sides of wall2; it does nothing when neither wall meets the
		/// other between its ends.
		/// </summary>
		static void IntersectWalls (BaseWall wall1, IntersectionLocation loc1, BaseWall wall2, IntersectionLocation loc2) {
			
			if(loc1 != IntersectionLocation.Between && loc2 != IntersectionLocation.Between)return;
			
			for(int s = 0; s < 4; s++){
				
				var w2WallEdges = new WallSegmentList();;
					
				// The side's segments are split in a copy, so the original segments keep their
				// links for the relinking step below.
				w2WallEdges = wall2.WallSides[s].Segments.Copy();
				
				// The full pass over every segment of wall1's four sides is repeated once for each
				// original segment of side s; j itself is not read.
				for(int j = 0; j < wall2.WallSides[s].Segments.Count; j++) {
					for(int i = 0; i < 4; i++) {
						for(int k = 0; k < wall1.WallSides[i].Segments.Count; k++) {
							
							var segment = wall1.WallSides[i].Segments[k];
							
							IntersectAndSplit(w2WallEdges, segment);
						}
					}
				}
				
				// Splitting at shared points can yield repeated or degenerate pieces; they are
				// cleared before wall1 is cut with them.
				RemoveDuplicateAndZeroLengthSegments(w2WallEdges);
				
				SplitWallWithSegments(wall1, w2WallEdges, false);
				
				// A piece whose endpoints match an old segment takes over that old segment's
				// Previous and Next neighbours.
				foreach(var oldSeg in wall2.WallSides[s].Segments) {
					foreach(var newSeg in w2WallEdges){
						if(oldSeg.p1.NearEqual(newSeg.p1) && oldSeg.p2.NearEqual(newSeg.p2)){
							ConnectTwoSegments(oldSeg.Previous, newSeg);
							ConnectTwoSegments(newSeg, oldSeg.Next);
						}
					}
				}
				
				// The side is refilled from the copy, dropping any piece whose length is near
				// zero.
				wall2.WallSides[s].Segments.Clear();
				
				foreach(var seg in w2WallEdges) {
					if(!Util.NearZero(seg.Length))wall2.WallSides[s].Segments.Add(seg);
				}
				
			}
			
			wall1.BuildEdgesFromSegments(false);
			wall2.BuildEdgesFromSegments(false);
			
			// Run in both orders, so each wall is checked for overlap with the other.
			EliminateIntersection(wall1, wall2);
			EliminateIntersection(wall2, wall1);
			
		}
		/// <summary>
		/// Entry point for joining two walls; the location of each wall relative to the other
		/// decides which strategy runs, and the first strategy that succeeds returns.
		/// </summary>
		static void IntersectWalls (BaseWall wall1, BaseWall wall2) {
			
			var loc1 = FindIntersectionLocation(wall1, wall2);
			var loc2 = FindIntersectionLocation(wall2, wall1);
			
			// Edges are refreshed before any case test, so the split helpers work on current
			// geometry.
			wall1.BuildEdgesFromSegments(false);
			wall2.BuildEdgesFromSegments(false);
			
			// Two dividing walls crossing mid-span: when SplitDividingWalls returns false, control
			// falls through to the general split below.
			if(wall1 is DivideRoomWall && wall2 is DivideRoomWall && loc1 == IntersectionLocation.Between && loc2 == IntersectionLocation.Between) {
				if(SplitDividingWalls(wall1, loc1, wall2, loc2)) {
					return;
				}
			}
			
			// T-junction between ordinary walls: one wall is met in its interior and the other
			// only at an end. The through-wall is passed first, e.g. loc1 Between and loc2 End
			// gives SplitOneLineSideToTwoWall(wall1, ..., wall2, ...).
			if(!(wall1 is DivideRoomWall) && !(wall2 is DivideRoomWall)) {
				if(loc1 == IntersectionLocation.Between) {
					if(loc2 == IntersectionLocation.Beginning || loc2 == IntersectionLocation.End) {
					
						SplitOneLineSideToTwoWall(wall1, loc1, wall2, loc2);
						
						return;
					}
				}
				if(loc2 == IntersectionLocation.Between) {
					if(loc1 == IntersectionLocation.Beginning || loc1 == IntersectionLocation.End) {
					
						SplitOneLineSideToTwoWall(wall2, loc2, wall1, loc1);
						
						return;
					}
				}
			}
			
			// Unlike the located overload, only sides 0 and 2 of wall2 are split here.
			for(int s = 0; s < 4; s += 2){
				
				var w2WallEdges = new WallSegmentList();
					
				w2WallEdges = wall2.WallSides[s].Segments.Copy();
				
				for(int j = 0; j < wall2.WallSides[s].Segments.Count; j++) {
					for(int i = 0; i < 4; i++) {
						for(int k = 0; k < wall1.WallSides[i].Segments.Count; k++) {
							
							var segment = wall1.WallSides[i].Segments[k];
							
							IntersectAndSplit(w2WallEdges, segment);
						}
					}
				}

				wall1.BuildEdgesFromSegments(false);
				wall2.BuildEdgesFromSegments(false);

				RemoveDuplicateAndZeroLengthSegments(w2WallEdges);
				
				SplitWallWithSegments(wall1, w2WallEdges, false);
				
				foreach(var oldSeg in wall2.WallSides[s].Segments) {
					foreach(var newSeg in w2WallEdges){
						if(oldSeg.p1.NearEqual(newSeg.p1) && oldSeg.p2.NearEqual(newSeg.p2)){
							ConnectTwoSegments(oldSeg.Previous, newSeg);
							ConnectTwoSegments(newSeg, oldSeg.Next);
						}
					}
				}
				
				wall2.WallSides[s].Segments.Clear();
				
				foreach(var seg in w2WallEdges) {
					if(!Util.NearZero(seg.Length))wall2.WallSides[s].Segments.Add(seg);
				}
				
			}
			
			wall1.BuildEdgesFromSegments(false);
			wall2.BuildEdgesFromSegments(false);
			
			EliminateIntersection(wall1, wall2);
			EliminateIntersection(wall2, wall1);
		}

		/// <summary>
		/// True when both segments run in the same direction and overlap end-to-start without
		/// merely touching. With wSide true, seg1 (0,0)-(4,0) and seg2 (-2,0)-(2,0) give true:
		/// seg1.p1 lies on seg2 and seg2.p2 lies on seg1.
		/// </summary>
		static bool SegmentsOverlapAtSide (WallSegment wSegment1, WallSegment wSegment2, bool wSide) {
			Vector2 dir1 = wSegment1.p2.SubtractNormalized(wSegment1.p1);
			Vector2 dir2 = wSegment2.p2.SubtractNormalized(wSegment2.p1);
			
			// Comparing unit directions also rejects collinear segments that run in opposite
			// directions.
			if(!dir1.NearEqual(dir2))return false;
		
			if(wSide) {
				if(!wSegment1.p1.NearEqual(wSegment2.p2) && wSegment1.p1.OnLineSegment(wSegment2.p1, wSegment2.p2) && wSegment2.p2.OnLineSegment(wSegment1.p1, wSegment1.p2))
					return true;
			} else {
				// Mirror case: seg1's end lies inside seg2 and seg2's start lies inside seg1, e.g.
				// seg1 (0,0)-(4,0) and seg2 (2,0)-(6,0).
				if(!wSegment1.p2.NearEqual(wSegment2.p1) && wSegment1.p2.OnLineSegment(wSegment2.p1, wSegment2.p2) && wSegment2.p1.OnLineSegment(wSegment1.p1, wSegment1.p2))
					return true;
			}
				
			return false;
		}

		/// <summary>
		/// Splits every wall in the list at the end where it touches list[0]. The list must be
		/// non-empty and hold only BaseWall items, or the casts throw.
		/// </summary>
		static void SplitAdjacentWalls (BaseObjectCollList list) {
			int j = 0;
			
			BaseWall wallCur = (BaseWall)list[0];
			
			for(j = 1; j < list.Count; j++) {
				
				BaseWall walladj = (BaseWall)list[j];
				
				IntersectionLocation adjWallLoc = FindIntersectionLocation(walladj, wallCur);
				
				// A wall met in its interior is a T-junction, not an adjacency, so it is skipped.
				if(adjWallLoc != IntersectionLocation.Between) {
					// When the direct test finds no contact, the reverse test gets a second
					// chance.
					if(adjWallLoc == IntersectionLocation.None)adjWallLoc = FindReverseLocation(walladj, wallCur);
					if(adjWallLoc != IntersectionLocation.None) {
						
						SplitAdjacentWallWithTwoWalls(walladj, adjWallLoc);
					}
				}
			}
		}

		/// <summary>
		/// Splits each other wall in cols at the end where it touches wall. This is skipped when
		/// another wall in cols already sits at that end.
		/// </summary>
		static void SplitAdjacentWalls (BaseWall wall, Torvolio.CyCore.Collections.BaseObjectCollList cols, bool w) {

			foreach(IBaseObject curnewObj in cols) {
				BaseWall curWall = (BaseWall)curnewObj;
				if(curWall != wall) {
					IntersectionLocation adjWallLoc = FindIntersectionLocation(curWall, wall);
					// With w false, a contact found only by the reverse test also refreshes
					// curWall's record of wall. The record is replaced only if one already exists.
					if(!w) {
						if(adjWallLoc == IntersectionLocation.None || adjWallLoc == IntersectionLocation.Between) {
							adjWallLoc = FindReverseLocation(curWall, wall);
							switch (adjWallLoc) {
							case IntersectionLocation.None:
								break;
							case IntersectionLocation.Between:
								break;
							default:
								// The break exits the loop after the first matching record; the
								// collection is modified inside, so iteration must not continue.
								foreach(IntersectionWall curint in curWall.intersectedWalls) {
									if(curint.WallGuid == wall.ObjectGuid) {
										IntersectionLocation il = FindIntersectionLocation(wall, curWall);
										InterceptWallWithList(curWall, wall, il, false);
										curWall.RemoveFromIntersectedWalls(wall);
										curWall.AddToIntersectedWalls(wall, adjWallLoc);
										break;
									}
								}
								break;
							}
						}
					}
					
					// adjWallLoc may already hold the reverse result from above; a Between result
					// still skips the split.
					if(adjWallLoc != IntersectionLocation.Between) {
						if(adjWallLoc == IntersectionLocation.None)adjWallLoc = FindReverseLocation(curWall, wall);
						if(adjWallLoc != IntersectionLocation.None && !HasOtherWallAtLocation(curWall, adjWallLoc, cols)) {
							SplitAdjacentWallWithTwoWalls(curWall, adjWallLoc);
						}
					}
				}
			}
		}

		/// <summary>
		/// Picks, among unvisited walls, the one reached by the smallest counter-clockwise turn
		/// from wall's outgoing direction, and marks it visited. Returns null when every candidate
		/// is visited.
		/// </summary>
		static BaseWall FindNextWallByAngle (BaseWall wall, IntersectionLocation loc, Torvolio.CyCore.Collections.BaseObjectCollList walls, Torvolio.CyCore.Collections.BaseObjectCollList visited, bool w) {
			BaseWall nextWall = null;
			
			double startAngle = wall.Direction.Angle;
			// At the End, the reversed direction is used, so the angle points from the end back
			// along the wall.
			if(loc == IntersectionLocation.End)startAngle = wall.Direction.Inverted().Angle;
			// Maps the angle into (0, 2π]: a + 2π for negatives, and near-zero becomes 2π, e.g.
			// -π/2 becomes 3π/2.
			if(startAngle < 0d || Util.NearZero(startAngle, dlz))startAngle = Math.PI + (Math.PI + startAngle);
			
			double minAngle = Math.PI * 2;
			
			foreach(IBaseObject curObj in walls) {
				BaseWall curWall = (BaseWall)curObj;
				if(curWall != wall && !visited.Contains(curWall)) {
					// The location is first looked for with the flag set to true, then with it
					// false, when the first result is no contact or a mid-span one.
					IntersectionLocation curLoc = FindIntersectionLocationInList(curWall, wall, walls, true);
					if(curLoc == IntersectionLocation.None || curLoc == IntersectionLocation.Between)curLoc = FindIntersectionLocationInList(curWall, wall, walls, false);
					
					double curAngle = curWall.Direction.Angle;
					if(curLoc == IntersectionLocation.End)curAngle = curWall.Direction.Inverted().Angle;
					if(curAngle <= 0d)curAngle = Math.PI + (Math.PI + curAngle);
					
					// Relative turn in (0, 2π]. With a start of π/2, a wall at π gives π/2 and one
					// at 0 (mapped to 2π) gives 3π/2, so the first wins.
					curAngle -= startAngle;
					if(curAngle <= 0d)curAngle += Math.PI * 2;
					
					// Strict comparison against an initial 2π means a candidate turning exactly
					// 2π, i.e. the same direction, is never picked, and ties keep the earlier
					// wall.
					if(curAngle < minAngle) {
						nextWall = curWall;
						minAngle = curAngle;
					}
				}
			}
			
			if(nextWall != null)visited.Add(nextWall);
			
			return nextWall;
		}

		/// <summary>
		/// Same selection as FindNextWallByAngle, but the caller supplies the start angle already
		/// in the normalised range.
		/// </summary>
		static BaseWall FindNextWallFromAngle (BaseWall wall, Torvolio.CyCore.Collections.BaseObjectCollList walls, Torvolio.CyCore.Collections.BaseObjectCollList visited, double startAngle, bool w) {
			double minAngle = Math.PI * 2;
			BaseWall nextWall = null;
			
			foreach(IBaseObject curObj in walls) {
				BaseWall curWall = (BaseWall)curObj;
				if(curWall != wall && !visited.Contains(curWall)) {
					IntersectionLocation curLoc = FindIntersectionLocation(curWall, wall);
					// Location fallbacks run in order: direct, nearest, then reverse.
					if(curLoc == IntersectionLocation.None || curLoc == IntersectionLocation.Between)curLoc = FindNearestIntersectionLocation(curWall, wall);
					if(curLoc == IntersectionLocation.None || curLoc == IntersectionLocation.Between)curLoc = FindReverseLocation(curWall, wall);
					
					double curAngle = curWall.Direction.Angle;
					if(curLoc == IntersectionLocation.End)curAngle = curWall.Direction.Inverted().Angle;
					if(curAngle <= 0d)curAngle = Math.PI + (Math.PI + curAngle);
					
					curAngle -= startAngle;
					if(curAngle <= 0d)curAngle += Math.PI * 2;
					
					if(curAngle < minAngle) {
						nextWall = curWall;
						minAngle = curAngle;
					}
				}
			}
			
			if(nextWall != null)visited.Add(nextWall);
			
			return nextWall;
		}

		/// <summary>
		/// Links seg1 to seg2 at a corner between their walls. When seg2's end lies straight ahead
		/// of seg1, seg1 is extended; otherwise an end-cap segment from wall2's or wall1's end is
		/// inserted between them.
		/// </summary>
		static void JoinSegmentsAtCorner (WallSegment seg1, WallSegment seg2, IntersectionLocation loc1, IntersectionLocation loc2) {
			BaseWall wall1 = seg1.WallSide.Owner as BaseWall;
			BaseWall wall2 = seg2.WallSide.Owner as BaseWall;
			
			WallSegment newseg = null;
			
			Vector2 dir2 = seg1.p2.SubtractNormalized(seg1.p1);
			// Direction from seg1's start to seg2's end; it matches seg1's own direction when
			// seg2's end lies straight ahead along seg1.
			Vector2 dir1 = seg2.p2.SubtractNormalized(seg1.p1);

			if(dir2.NearEqual(dir1, dlz) || dir2.NearEqual(dir2.Inverted(), dlz)) {
				
				// The straight-ahead case just moves seg1's end onto seg2's start, and no cap is
				// added.
				seg1.p2.CopyValuesFrom(seg2.p1);
				
				ConnectTwoSegments(seg1, seg2);
				
				return;
			}
			
			// seg1's start lying left of seg2 selects a cap on wall2 at its loc2 end. Any other
			// loc2 adds nothing.
			if(seg2.OnLeftSide(seg1.p1)) {
				switch (loc2) {
					case IntersectionLocation.Beginning:
						
						// No cap is needed when seg1 already ends at the corner the cap would
						// reach.
						if(Util.NearZero(seg1.p2.GetDistanceTo(wall2.TopViewEdges[0]))) break;
						
						// Beginning cap: a new side-3 segment from TopViewEdges[3] to
						// TopViewEdges[0]; the End cap uses side 1 from TopViewEdges[1] to [2].
						newseg = new WallSegment(wall2.WallSides[3], wall2.TopViewEdges[3], wall2.TopViewEdges[0]);
						
						// If the cap line crosses or overlaps seg1, both are trimmed to meet at
						// that point; otherwise the cap starts where seg1 ends.
						var result = Intersection2.IntersectionTwoLines(newseg, seg1);
						
						if(result.Hit) {
							if(result.Type == Intersection2.LineIntersectionType.Cross ||
							   result.Type == Intersection2.LineIntersectionType.Overlap) {
								newseg.p1.CopyValuesFrom(result.IntersectionPoint);
								seg1.p2.CopyValuesFrom(result.IntersectionPoint);
							} else {
								newseg.p1.CopyValuesFrom(seg1.p2);
							}
						} else {
							newseg.p1.CopyValuesFrom(seg1.p2);
						}
						
						ConnectTwoSegments(seg1, newseg);
						ConnectTwoSegments(newseg, seg2);
						
						// The cap is added to the side's own list so later edge rebuilds include
						// it.
						wall2.WallSides[3].Segments.Add(newseg);
						
						break;
					case IntersectionLocation.End:
						if(Util.NearZero(seg1.p2.GetDistanceTo(wall2.TopViewEdges[2])))break;
						
						newseg = new WallSegment(wall2.WallSides[1], wall2.TopViewEdges[1], wall2.TopViewEdges[2]);
						
						var result2 = Intersection2.IntersectionTwoLines(newseg, seg1);
						
						if(result2.Hit) {
							if(result2.Type == Intersection2.LineIntersectionType.Cross ||
							   result2.Type == Intersection2.LineIntersectionType.Overlap) {
								newseg.p1.CopyValuesFrom(result2.IntersectionPoint);
								seg1.p2.CopyValuesFrom(result2.IntersectionPoint);
							} else {
								newseg.p1.CopyValuesFrom(seg1.p2);
							}
						} else {
							newseg.p1.CopyValuesFrom(seg1.p2);
						}
						
						ConnectTwoSegments(seg1, newseg);
						ConnectTwoSegments(newseg, seg2);
						
						wall2.WallSides[1].Segments.Add(newseg);
						
						break;
				}			
			}
			
			// Mirror case: seg2's start lying left of seg1 caps wall1 at its loc1 end. Here the
			// cap's p2 and seg2's p1 are moved, instead of seg1's end.
			if(seg1.OnLeftSide(seg2.p1)) {
				
				switch (loc1) {
					case IntersectionLocation.Beginning:
						
						if(Util.NearZero(seg2.p1.GetDistanceTo(wall1.TopViewEdges[0]))) break;
						
						newseg = new WallSegment(wall1.WallSides[3], wall1.TopViewEdges[3], wall1.TopViewEdges[0]);
						
						var result = Intersection2.IntersectionTwoLines(newseg, seg2);
						
						if(result.Hit) {
							if(result.Type == Intersection2.LineIntersectionType.Cross ||
							   result.Type == Intersection2.LineIntersectionType.Overlap) {
								newseg.p2.CopyValuesFrom(result.IntersectionPoint);
								seg2.p1.CopyValuesFrom(result.IntersectionPoint);
							} else {
								newseg.p2.CopyValuesFrom(seg2.p1);
							}
						} else {
							newseg.p2.CopyValuesFrom(seg2.p1);
						}
						
						ConnectTwoSegments(seg1, newseg);
						ConnectTwoSegments(newseg, seg2);
						
						wall1.WallSides[3].Segments.Add(newseg);
						
						break;
					case IntersectionLocation.End:
						if(Util.NearZero(seg2.p1.GetDistanceTo(wall1.TopViewEdges[2])))break;
						
						newseg = new WallSegment(wall1.WallSides[1], wall1.TopViewEdges[1], wall1.TopViewEdges[2]);
						
						var result2 = Intersection2.IntersectionTwoLines(newseg, seg2);
						
						if(result2.Hit) {
							if(result2.Type == Intersection2.LineIntersectionType.Cross ||
							   result2.Type == Intersection2.LineIntersectionType.Overlap) {
								newseg.p2.CopyValuesFrom(result2.IntersectionPoint);
								seg2.p1.CopyValuesFrom(result2.IntersectionPoint);
							} else {
								newseg.p2.CopyValuesFrom(seg2.p1);
							}
						} else {
							newseg.p2.CopyValuesFrom(seg2.p1);
						}
						
						ConnectTwoSegments(seg1, newseg);
						ConnectTwoSegments(newseg, seg2);
						
						wall1.WallSides[1].Segments.Add(newseg);
						
						break;
				}
			}
		}
	}
}
