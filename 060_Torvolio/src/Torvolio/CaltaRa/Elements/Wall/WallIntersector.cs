/*
 * Finds which wall-like objects on a foil join a given wall in top view, and cuts a candidate list
 * down to the walls that really join it. CollectJoiningWalls scans the foil's objects in order and
 * filters them by type, parent and size. It adds a candidate when the outlines overlap, when
 * center lines cross, or when a corner of the wall meets the candidate's outline. In that last
 * case it also moves the wall's corner points and center line ends onto the candidate, so the
 * wall's geometry changes as a side effect. DropNonJoiningWalls takes a list of walls and removes
 * entries from it in place. It first marks entries using outline, shared-edge, segment and
 * parallel-overlap tests, and only then removes the marked ones.
 */
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;

namespace Torvolio.CaltaRa.Elements.Wall
{
	public sealed partial class WallIntersector
	{
		/// <summary>
		/// Private constructor, so no instance can be made from outside the class and its static
		/// members are used directly.
		/// </summary>
		private WallIntersector()
		{
		}

		/// <summary>
		/// Returns the candidates that join wall and may snap wall's corners and center line onto
		/// them. TopViewEdges holds four corners: 0 and 3 sit at the center line's p1 end and 1 and
		/// 2 at its p2 end, so 0–1 and 2–3 are the long sides. With stopAtSelf true, the scan ends
		/// on reaching wall itself, so only objects listed before it count. With it false, wall is
		/// just skipped. A null wall yields an empty list.
		/// </summary>
		private static BaseObjectCollList CollectJoiningWalls(BaseWall wall, BFoil foil, BStory story, bool stopAtSelf)
		{
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			if ((object)wall == null)
			{
				return baseObjectCollList;
			}
			Intersection2.PolyRelationType polyRelationType = Intersection2.PolyRelationType.PolyOutPoly;
			foreach (IBaseObject insertedObject in foil.BaseObjectList)
			{
				// The cast throws InvalidCastException if the foil holds an object that is not a
				// BaseObject. Objects of none of the wall-like types end up null below and are
				// skipped.
				BaseObject baseObject = (BaseObject)insertedObject;
				BaseWall baseWall = baseObject as BaseWall;
				if (baseWall == null)
				{
					baseWall = baseObject as DivideRoomWall;
				}
				if (baseWall == null)
				{
					baseWall = baseObject as BaseBearer;
				}
				if (baseWall == null)
				{
					baseWall = baseObject as BaseStripFoundation;
				}
				// Objects that adjust only themselves never join. Bearers pair only with bearers,
				// strip foundations only with strip foundations, and other walls only with walls
				// of neither kind. For example, a plain wall against a BaseBearer candidate is
				// skipped.
				if (baseWall == null || baseWall.IntersectionMode == IntersectionMode.AdjustItselfOnly || wall is BaseBearer && !(baseWall is BaseBearer) || !(wall is BaseBearer) && baseWall is BaseBearer || wall is BaseStripFoundation && !(baseWall is BaseStripFoundation) || !(wall is BaseStripFoundation) && baseWall is BaseStripFoundation)
				{
					continue;
				}
				System.Guid objectGuid = baseWall.ObjectGuid;
				// Identity is checked by ObjectGuid rather than by reference.
				if (objectGuid == wall.ObjectGuid)
				{
					if (!stopAtSelf)
					{
						continue;
					}
					break;
				}
				// Degenerate candidates are ignored: near-zero length, height of zero or less, or
				// center line ends that coincide. So are candidates with IntersectWithInserted
				// off, ones for which dmw fails, and ones whose Parent is a different object by
				// reference.
				if (Util.NearZero(baseWall.Length) || baseWall.Props.Height <= 0.0 || Util.NearZero(baseWall.CenterLine.p1.GetDistanceTo(baseWall.CenterLine.p2)) || !baseWall.IntersectWithInserted || !dmw(wall, baseWall) || (object)baseWall.Parent != (object)wall.Parent)
				{
					continue;
				}
				Poly2List poly2List = new Poly2List();
				poly2List.Add(wall.TopViewEdgesIntersected);
				poly2List.Add(baseWall.TopViewEdgesIntersected);
				// The relation is tried up to three times, from the intersected outlines down to
				// the raw ones, moving on only while the result is PolyOutPoly. An inside result
				// adds the candidate without moving any of wall's points.
				polyRelationType = Intersection2.RelationTwoPolygons(wall.TopViewEdgesIntersected, baseWall.TopViewEdgesIntersected);
				if (polyRelationType == Intersection2.PolyRelationType.PolyOutPoly)
				{
					polyRelationType = Intersection2.RelationTwoPolygons(wall.TopViewEdges, baseWall.TopViewEdgesIntersected);
				}
				if (polyRelationType == Intersection2.PolyRelationType.PolyOutPoly)
				{
					polyRelationType = Intersection2.RelationTwoPolygons(wall.TopViewEdges, baseWall.TopViewEdges);
				}
				if (polyRelationType == Intersection2.PolyRelationType.PolyInsidePoly)
				{
					baseObjectCollList.Add(baseWall);
					continue;
				}
				// Two DivideRoomWalls join when their center lines cross at an inside point.
				if (baseWall is DivideRoomWall && wall is DivideRoomWall)
				{
					Line2 line = new Line2(baseWall.CenterLine);
					Line2 line2 = new Line2(wall.CenterLine);
					Intersection2.LineIntersectionResult lineIntersectionResult2 = Intersection2.IntersectionTwoLines(line, line2);
					if (lineIntersectionResult2.Hit && lineIntersectionResult2.Type == Intersection2.LineIntersectionType.InsidePoint)
					{
						baseObjectCollList.Add(baseWall);
						continue;
					}
				}
				// A DivideRoomWall candidate against another kind of wall is tested with its
				// center line against the wall's two intersected long sides, 0–1 and then 2–3.
				if (baseWall is DivideRoomWall && !(wall is DivideRoomWall))
				{
					Line2 line3 = new Line2(baseWall.CenterLine);
					Intersection2.LineIntersectionResult lineIntersectionResult3 = Intersection2.IntersectionTwoLines(line3.p1, line3.p2, wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[1]);
					if (lineIntersectionResult3.Hit && lineIntersectionResult3.Type == Intersection2.LineIntersectionType.InsidePoint)
					{
						baseObjectCollList.Add(baseWall);
						continue;
					}
					lineIntersectionResult3 = Intersection2.IntersectionTwoLines(line3.p1, line3.p2, wall.TopViewEdgesIntersected[2], wall.TopViewEdgesIntersected[3]);
					if (lineIntersectionResult3.Hit && lineIntersectionResult3.Type == Intersection2.LineIntersectionType.InsidePoint)
					{
						baseObjectCollList.Add(baseWall);
						continue;
					}
				}
				// This is the mirror case: wall's own center line is tested against the
				// candidate's long sides.
				if (!(baseWall is DivideRoomWall) && wall is DivideRoomWall)
				{
					Line2 line4 = new Line2(wall.CenterLine);
					Intersection2.LineIntersectionResult lineIntersectionResult4 = Intersection2.IntersectionTwoLines(line4.p1, line4.p2, baseWall.TopViewEdgesIntersected[0], baseWall.TopViewEdgesIntersected[1]);
					if (lineIntersectionResult4.Hit && lineIntersectionResult4.Type == Intersection2.LineIntersectionType.InsidePoint)
					{
						baseObjectCollList.Add(baseWall);
						continue;
					}
					lineIntersectionResult4 = Intersection2.IntersectionTwoLines(line4.p1, line4.p2, baseWall.TopViewEdgesIntersected[2], baseWall.TopViewEdgesIntersected[3]);
					if (lineIntersectionResult4.Hit && lineIntersectionResult4.Type == Intersection2.LineIntersectionType.InsidePoint)
					{
						baseObjectCollList.Add(baseWall);
						continue;
					}
				}
				// This is the snapping pass over the candidate's four intersected corners. The
				// first match adds the candidate and breaks out of the for loop only, so the
				// foreach carries on with the next candidate. Each candidate moves wall at most
				// once. Direction gives the perpendiculars used to rebuild the opposite corner at
				// Thickness distance.
				Vector2 vector = new Vector2(wall.Direction);
				for (int i = 0; i < 4; i++)
				{
					// Corner 0 within dlz of candidate corner i takes that exact position. Corner
					// 3 is rebuilt Thickness away, and p1 moves to their midpoint, keeping its z.
					// For example, with Thickness 0.2, p1 ends 0.1 from each of corners 0 and 3.
					if (wall.TopViewEdges[0].NearEqual(baseWall.TopViewEdgesIntersected[i], dlz))
					{
						wall.TopViewEdges[0].GetDistanceTo(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[0].CopyValuesFrom(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[3] = wall.TopViewEdges[0].AddedToPoint(wall.Thickness, vector.Perpendiculared());
						wall.CenterLine.p1 = new Vector3(wall.TopViewEdges[0].MidPoint(wall.TopViewEdges[3]), wall.CenterLine.p1.z);
						wall.AdjustLength();
						baseObjectCollList.Add(baseWall);
						break;
					}
					// This is the same as above for corner 3. It uses the opposite perpendicular,
					// so corner 0 lands back on the other side.
					if (wall.TopViewEdges[3].NearEqual(baseWall.TopViewEdgesIntersected[i], dlz))
					{
						wall.TopViewEdges[3].GetDistanceTo(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[3].CopyValuesFrom(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[0] = wall.TopViewEdges[3].AddedToPoint(wall.Thickness, vector.PerpendicularedRight());
						wall.CenterLine.p1 = new Vector3(wall.TopViewEdges[0].MidPoint(wall.TopViewEdges[3]), wall.CenterLine.p1.z);
						wall.AdjustLength();
						baseObjectCollList.Add(baseWall);
						break;
					}
					// Corners at the p2 end move p2 instead of p1. Corner 2 is rebuilt from corner
					// 1.
					if (wall.TopViewEdges[1].NearEqual(baseWall.TopViewEdgesIntersected[i], dlz))
					{
						wall.TopViewEdges[1].GetDistanceTo(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[1].CopyValuesFrom(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[2] = wall.TopViewEdges[1].AddedToPoint(wall.Thickness, vector.Perpendiculared());
						wall.CenterLine.p2 = new Vector3(wall.TopViewEdges[1].MidPoint(wall.TopViewEdges[2]), wall.CenterLine.p2.z);
						wall.AdjustLength();
						baseObjectCollList.Add(baseWall);
						break;
					}
					// Corner 2 snaps, and corner 1 is rebuilt from it with the opposite
					// perpendicular. p2 then moves to their midpoint.
					if (wall.TopViewEdges[2].NearEqual(baseWall.TopViewEdgesIntersected[i], dlz))
					{
						wall.TopViewEdges[2].GetDistanceTo(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[2].CopyValuesFrom(baseWall.TopViewEdgesIntersected[i]);
						wall.TopViewEdges[1] = wall.TopViewEdges[2].AddedToPoint(wall.Thickness, vector.PerpendicularedRight());
						wall.CenterLine.p2 = new Vector3(wall.TopViewEdges[1].MidPoint(wall.TopViewEdges[2]), wall.CenterLine.p2.z);
						wall.AdjustLength();
						baseObjectCollList.Add(baseWall);
						break;
					}
					// start is read here on each iteration, after any earlier snap. The foot below
					// is therefore dropped from the current center line start.
					Vector2 start = new Vector2(wall.CenterLine.p1);
					Vector2 end = new Vector2(wall.CenterLine.p2);
					// The index wraps so that the four candidate edges are 0–1, 1–2, 2–3 and 3–0.
					// For example, i = 3 pairs with corner 0.
					int next = i + 1;
					if (next >= 4)
					{
						next = 0;
					}
					Line2 edge = new Line2(baseWall.TopViewEdgesIntersected[i], baseWall.TopViewEdgesIntersected[next]);
					// Edges of near-zero length are skipped, since they give no usable line to
					// project onto or intersect.
					if (!(edge == null) && !Util.NearZero(edge.Length))
					{
						// Corner 0 on the edge, with long side 0–1 meeting it, moves the center
						// line start to the foot of its perpendicular on the edge. z is left
						// unchanged, and then Reset and AdjustLength are called. If no foot is
						// found, the checks below still run.
						if (wall.TopViewEdges[0].OnLineSegment(edge.p1, edge.p2, true, dlz) && Intersection2.IntersectionTwoLines(wall.TopViewEdges[0], wall.TopViewEdges[1], edge.p1, edge.p2).Hit)
						{
							Vector2 foot = edge.PerpendicularPoint(start);
							if (foot != null)
							{
								wall.CenterLine.p1.x = foot.x;
								wall.CenterLine.p1.y = foot.y;
								wall.Reset();
								wall.AdjustLength();
								baseObjectCollList.Add(baseWall);
								break;
							}
						}
						// Corner 3 on the edge moves to the single point where side 2–3 crosses
						// the edge. Collinear or other results do not count. Corner 0 and p1 are
						// then rebuilt from it.
						if (wall.TopViewEdges[3].OnLineSegment(edge.p1, edge.p2, true, dlz))
						{
							Intersection2.LineIntersectionResult lineIntersectionResult5 = Intersection2.IntersectionTwoLines(wall.TopViewEdges[2], wall.TopViewEdges[3], edge.p1, edge.p2);
							if (lineIntersectionResult5.Hit && lineIntersectionResult5.Type == Intersection2.LineIntersectionType.OneIntersect)
							{
								wall.TopViewEdges[3].GetDistanceTo(lineIntersectionResult5.IntersectionPoint);
								wall.TopViewEdges[3].CopyValuesFrom(lineIntersectionResult5.IntersectionPoint);
								wall.TopViewEdges[0] = wall.TopViewEdges[3].AddedToPoint(wall.Thickness, vector.PerpendicularedRight());
								wall.CenterLine.p1 = new Vector3(wall.TopViewEdges[0].MidPoint(wall.TopViewEdges[3]), wall.CenterLine.p1.z);
								wall.AdjustLength();
								baseObjectCollList.Add(baseWall);
								break;
							}
						}
						// Corner 1 on the edge moves to where side 0–1 crosses the edge. Corner 2
						// and p2 then follow.
						if (wall.TopViewEdges[1].OnLineSegment(edge.p1, edge.p2, true, dlz))
						{
							Intersection2.LineIntersectionResult lineIntersectionResult6 = Intersection2.IntersectionTwoLines(wall.TopViewEdges[0], wall.TopViewEdges[1], edge.p1, edge.p2);
							if (lineIntersectionResult6.Hit && lineIntersectionResult6.Type == Intersection2.LineIntersectionType.OneIntersect)
							{
								wall.TopViewEdges[1].GetDistanceTo(lineIntersectionResult6.IntersectionPoint);
								wall.TopViewEdges[1].CopyValuesFrom(lineIntersectionResult6.IntersectionPoint);
								wall.TopViewEdges[2] = wall.TopViewEdges[1].AddedToPoint(wall.Thickness, vector.Perpendiculared());
								wall.CenterLine.p2 = new Vector3(wall.TopViewEdges[1].MidPoint(wall.TopViewEdges[2]), wall.CenterLine.p2.z);
								wall.AdjustLength();
								baseObjectCollList.Add(baseWall);
								break;
							}
						}
						// Corner 2 on the edge moves to where side 3–2 crosses it. Corner 1 and p2
						// are rebuilt from corner 2.
						if (wall.TopViewEdges[2].OnLineSegment(edge.p1, edge.p2, true, dlz))
						{
							Intersection2.LineIntersectionResult lineIntersectionResult7 = Intersection2.IntersectionTwoLines(wall.TopViewEdges[3], wall.TopViewEdges[2], edge.p1, edge.p2);
							if (lineIntersectionResult7.Hit && lineIntersectionResult7.Type == Intersection2.LineIntersectionType.OneIntersect)
							{
								wall.TopViewEdges[2].GetDistanceTo(lineIntersectionResult7.IntersectionPoint);
								wall.TopViewEdges[2].CopyValuesFrom(lineIntersectionResult7.IntersectionPoint);
								wall.TopViewEdges[1] = wall.TopViewEdges[2].AddedToPoint(wall.Thickness, vector.PerpendicularedRight());
								wall.CenterLine.p2 = new Vector3(wall.TopViewEdges[1].MidPoint(wall.TopViewEdges[2]), wall.CenterLine.p2.z);
								wall.AdjustLength();
								baseObjectCollList.Add(baseWall);
								break;
							}
						}
					}
				}
			}
			return baseObjectCollList;
		}

		/// <summary>
		/// Removes from walls, in place, every entry marked by the passes below. The marks are
		/// gathered in a separate list and removed only at the end, because removing inside a
		/// foreach over walls would break the enumeration. A null or empty list returns at once.
		/// wall's own geometry is only read here.
		/// </summary>
		private static void DropNonJoiningWalls(BaseWall wall, BaseObjectCollList walls)
		{
			if (walls == null || walls.Count == 0)
			{
				return;
			}
			BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
			// searchOn ends the nested dpc search after its first hit, so at most one entry is
			// marked there.
			bool searchOn = true;
			bool hasEnclosedWall = false;
			// hasEnclosedWall is set when some entry has all four raw corners inside wall's
			// intersected outline. Only then does the dpc search run.
			foreach (IBaseObject item in walls)
			{
				BaseWall enclosed = (BaseWall)item;
				if (wall.TopViewEdgesIntersected.IsPointInside(enclosed.TopViewEdges[0], true, true) && wall.TopViewEdgesIntersected.IsPointInside(enclosed.TopViewEdges[1], true, true) && wall.TopViewEdgesIntersected.IsPointInside(enclosed.TopViewEdges[2], true, true) && wall.TopViewEdgesIntersected.IsPointInside(enclosed.TopViewEdges[3], true, true))
				{
					hasEnclosedWall = true;
					break;
				}
			}
			// This marks the first entry for which dpc holds with wall and also with some other
			// distinct entry.
			if (hasEnclosedWall)
			{
				foreach (IBaseObject item2 in walls)
				{
					BaseWall inner = (BaseWall)item2;
					if (dpc(wall, inner))
					{
						foreach (IBaseObject item3 in walls)
						{
							BaseWall other = (BaseWall)item3;
							if ((object)inner != (object)other && dpc(inner, other))
							{
								baseObjectCollList.Add(inner);
								searchOn = false;
								break;
							}
						}
					}
					if (!searchOn)
					{
						break;
					}
				}
			}
			// This is the main pass. Each candidate is marked, together with linked entries, when
			// it matches the outline or segment tests. It is left alone when it sits beside wall
			// along a shared side.
			foreach (IBaseObject item4 in walls)
			{
				BaseWall candidate = (BaseWall)item4;
				// An identical outline marks the candidate. Its intersectedWalls are then looked
				// up by guid in wall's document, and any of them that are also in walls and not
				// yet marked are marked too.
				if (wall.TopViewEdges.AllPointsEqual(candidate.TopViewEdges, true))
				{
					baseObjectCollList.Add(candidate);
					{
						foreach (IntersectionWall intersection in candidate.intersectedWalls)
						{
							BaseObject found = wall.Document.FindBaseObjectByGuid(intersection.WallGuid) as BaseObject;
							if (found != null)
							{
								BaseWall linked = found as BaseWall;
								if (linked != null && walls.Contains(linked) && !baseObjectCollList.Contains(linked))
								{
									baseObjectCollList.Add(linked);
								}
							}
						}
						continue;
					}
				}
				// The eight tests look for one of wall's long sides, 0–1 or 2–3, coinciding with
				// an edge of the candidate. When the corner order is reversed, wall's far corners
				// must also lie outside the candidate. Any such match means the two lie side by
				// side, and the segment test is skipped.
				bool checkSegments = true;
				if (wall.TopViewEdgesIntersected[0].NearEqual(candidate.TopViewEdgesIntersected[1]) && wall.TopViewEdgesIntersected[1].NearEqual(candidate.TopViewEdgesIntersected[2]))
				{
					checkSegments = false;
				}
				if (wall.TopViewEdgesIntersected[0].NearEqual(candidate.TopViewEdgesIntersected[3]) && wall.TopViewEdgesIntersected[1].NearEqual(candidate.TopViewEdgesIntersected[0]))
				{
					checkSegments = false;
				}
				if (wall.TopViewEdgesIntersected[0].NearEqual(candidate.TopViewEdgesIntersected[2]) && wall.TopViewEdgesIntersected[1].NearEqual(candidate.TopViewEdgesIntersected[1]) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2], true, true) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3], true, true))
				{
					checkSegments = false;
				}
				if (wall.TopViewEdgesIntersected[0].NearEqual(candidate.TopViewEdgesIntersected[0]) && wall.TopViewEdgesIntersected[1].NearEqual(candidate.TopViewEdgesIntersected[3]) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[2], true, true) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[3], true, true))
				{
					checkSegments = false;
				}
				if (wall.TopViewEdgesIntersected[2].NearEqual(candidate.TopViewEdgesIntersected[3]) && wall.TopViewEdgesIntersected[3].NearEqual(candidate.TopViewEdgesIntersected[0]))
				{
					checkSegments = false;
				}
				if (wall.TopViewEdgesIntersected[2].NearEqual(candidate.TopViewEdgesIntersected[1]) && wall.TopViewEdgesIntersected[3].NearEqual(candidate.TopViewEdgesIntersected[2]))
				{
					checkSegments = false;
				}
				if (wall.TopViewEdgesIntersected[2].NearEqual(candidate.TopViewEdgesIntersected[2]) && wall.TopViewEdgesIntersected[3].NearEqual(candidate.TopViewEdgesIntersected[1]) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0], true, true) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1], true, true))
				{
					checkSegments = false;
				}
				if (wall.TopViewEdgesIntersected[2].NearEqual(candidate.TopViewEdgesIntersected[0]) && wall.TopViewEdgesIntersected[3].NearEqual(candidate.TopViewEdgesIntersected[3]) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[0], true, true) && !candidate.TopViewEdgesIntersected.IsPointInside(wall.TopViewEdgesIntersected[1], true, true))
				{
					checkSegments = false;
				}
				Line2 line = null;
				Line2 line2 = null;
				// The segment test uses dml lines for side 0 and then side 2, each only when that
				// side has segments. The candidate is marked when the first line's p1 and the
				// second line's p2 both lie inside its intersected outline.
				if (checkSegments)
				{
					if (wall.WallSides[0].Segments.Count > 0)
					{
						line = dml(wall, 0, true);
						line2 = dml(wall, 0, false);
						if (line != null && line2 != null && candidate.TopViewEdgesIntersected.IsPointInside(line.p1, true, true) && candidate.TopViewEdgesIntersected.IsPointInside(line2.p2, true, true))
						{
							baseObjectCollList.Add(candidate);
							{
								foreach (IntersectionWall intersection in candidate.intersectedWalls)
								{
									BaseObject found = wall.Document.FindBaseObjectByGuid(intersection.WallGuid) as BaseObject;
									if (found != null)
									{
										BaseWall linked = found as BaseWall;
										if (linked != null && walls.Contains(linked) && !baseObjectCollList.Contains(linked))
										{
											baseObjectCollList.Add(linked);
										}
									}
								}
								// continue moves on to the next candidate, so a candidate marked
								// here skips the reverse test.
								continue;
							}
						}
					}
					if (wall.WallSides[2].Segments.Count > 0)
					{
						line = dml(wall, 2, true);
						line2 = dml(wall, 2, false);
						if (line != null && line2 != null && candidate.TopViewEdgesIntersected.IsPointInside(line.p1, true, true) && candidate.TopViewEdgesIntersected.IsPointInside(line2.p2, true, true))
						{
							baseObjectCollList.Add(candidate);
							{
								foreach (IntersectionWall intersection in candidate.intersectedWalls)
								{
									BaseObject found = wall.Document.FindBaseObjectByGuid(intersection.WallGuid) as BaseObject;
									if (found != null)
									{
										BaseWall linked = found as BaseWall;
										if (linked != null && walls.Contains(linked) && !baseObjectCollList.Contains(linked))
										{
											baseObjectCollList.Add(linked);
										}
									}
								}
								continue;
							}
						}
					}
				}
				// This is the reverse test with the roles swapped: candidate edges against wall. A
				// side-by-side match here keeps the candidate in the list.
				checkSegments = true;
				if (candidate.TopViewEdgesIntersected[0].NearEqual(wall.TopViewEdgesIntersected[1]) && candidate.TopViewEdgesIntersected[1].NearEqual(wall.TopViewEdgesIntersected[2]))
				{
					checkSegments = false;
				}
				if (candidate.TopViewEdgesIntersected[0].NearEqual(wall.TopViewEdgesIntersected[3]) && candidate.TopViewEdgesIntersected[1].NearEqual(wall.TopViewEdgesIntersected[0]))
				{
					checkSegments = false;
				}
				if (candidate.TopViewEdgesIntersected[0].NearEqual(wall.TopViewEdgesIntersected[2]) && candidate.TopViewEdgesIntersected[1].NearEqual(wall.TopViewEdgesIntersected[1]) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[2], true, true) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[3], true, true))
				{
					checkSegments = false;
				}
				if (candidate.TopViewEdgesIntersected[0].NearEqual(wall.TopViewEdgesIntersected[0]) && candidate.TopViewEdgesIntersected[1].NearEqual(wall.TopViewEdgesIntersected[3]) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[2], true, true) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[3], true, true))
				{
					checkSegments = false;
				}
				if (candidate.TopViewEdgesIntersected[2].NearEqual(wall.TopViewEdgesIntersected[3]) && candidate.TopViewEdgesIntersected[3].NearEqual(wall.TopViewEdgesIntersected[0]))
				{
					checkSegments = false;
				}
				if (candidate.TopViewEdgesIntersected[2].NearEqual(wall.TopViewEdgesIntersected[1]) && candidate.TopViewEdgesIntersected[3].NearEqual(wall.TopViewEdgesIntersected[2]))
				{
					checkSegments = false;
				}
				if (candidate.TopViewEdgesIntersected[2].NearEqual(wall.TopViewEdgesIntersected[2]) && candidate.TopViewEdgesIntersected[3].NearEqual(wall.TopViewEdgesIntersected[1]) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[0], true, true) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[1], true, true))
				{
					checkSegments = false;
				}
				if (candidate.TopViewEdgesIntersected[2].NearEqual(wall.TopViewEdgesIntersected[0]) && candidate.TopViewEdgesIntersected[3].NearEqual(wall.TopViewEdgesIntersected[3]) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[0], true, true) && !wall.TopViewEdgesIntersected.IsPointInside(candidate.TopViewEdgesIntersected[1], true, true))
				{
					checkSegments = false;
				}
				if (!checkSegments)
				{
					continue;
				}
				// These are the candidate's own segment lines, tested against wall's intersected
				// outline. Side 0 is tried first and then side 2.
				if (candidate.WallSides[0].Segments.Count > 0)
				{
					line = dml(candidate, 0, true);
					line2 = dml(candidate, 0, false);
					if (line != null && line2 != null && wall.TopViewEdgesIntersected.IsPointInside(line.p1, true, true) && wall.TopViewEdgesIntersected.IsPointInside(line2.p2, true, true))
					{
						baseObjectCollList.Add(candidate);
						{
							foreach (IntersectionWall intersection in candidate.intersectedWalls)
							{
								BaseObject found = wall.Document.FindBaseObjectByGuid(intersection.WallGuid) as BaseObject;
								if (found != null)
								{
									BaseWall linked = found as BaseWall;
									if (linked != null && walls.Contains(linked) && !baseObjectCollList.Contains(linked))
									{
										baseObjectCollList.Add(linked);
									}
								}
							}
							continue;
						}
					}
				}
				if (candidate.WallSides[2].Segments.Count <= 0)
				{
					continue;
				}
				line = dml(candidate, 2, true);
				line2 = dml(candidate, 2, false);
				if (line == null || line2 == null || !wall.TopViewEdgesIntersected.IsPointInside(line.p1, true, true) || !wall.TopViewEdgesIntersected.IsPointInside(line2.p2, true, true))
				{
					continue;
				}
				// The candidate is marked along with linked entries that are in walls and not yet
				// marked, in the same way as above.
				baseObjectCollList.Add(candidate);
				foreach (IntersectionWall intersection in candidate.intersectedWalls)
				{
					BaseObject found = wall.Document.FindBaseObjectByGuid(intersection.WallGuid) as BaseObject;
					if (found != null)
					{
						BaseWall linked = found as BaseWall;
						if (linked != null && walls.Contains(linked) && !baseObjectCollList.Contains(linked))
						{
							baseObjectCollList.Add(linked);
						}
					}
				}
			}
			// This is the parallel overlap pass over every ordered pair of distinct entries whose
			// directions are near-equal or opposite within dlz. If any corner of one lies on a
			// long side of the other, the second entry of the pair is marked. It is not marked if
			// it is already marked or if one of its intersectedWalls carries wall's guid. The pair
			// loop costs n² steps.
			foreach (IBaseObject item10 in walls)
			{
				BaseWall first = (BaseWall)item10;
				{
					foreach (IBaseObject item11 in walls)
					{
						BaseWall second = (BaseWall)item11;
						if ((object)first == (object)second)
						{
							continue;
						}
						if (first.Direction.NearEqual(second.Direction, dlz) || first.Direction.NearEqual(second.Direction.Inverted(), dlz))
						{
							// The four branches are tried in order: first's corners on second's
							// side 0–1, then on its side 2–3, then second's corners on first's
							// side 0–1, then on its side 2–3. Only the first branch that matches
							// runs, and every branch applies the same marking rule.
							if (first.TopViewEdges[0].OnLineSegment(second.TopViewEdges[0], second.TopViewEdges[1], false) || first.TopViewEdges[1].OnLineSegment(second.TopViewEdges[0], second.TopViewEdges[1], false) || first.TopViewEdges[2].OnLineSegment(second.TopViewEdges[0], second.TopViewEdges[1], false) || first.TopViewEdges[3].OnLineSegment(second.TopViewEdges[0], second.TopViewEdges[1], false))
							{
								if (!baseObjectCollList.Contains(second))
								{
									bool notLinked = true;
									foreach (IntersectionWall intersectedWall in second.intersectedWalls)
									{
										if (intersectedWall.WallGuid == wall.ObjectGuid)
										{
											notLinked = false;
											break;
										}
									}
									if (notLinked)
									{
										baseObjectCollList.Add(second);
									}
								}
							}
							else if (first.TopViewEdges[0].OnLineSegment(second.TopViewEdges[2], second.TopViewEdges[3], false) || first.TopViewEdges[1].OnLineSegment(second.TopViewEdges[2], second.TopViewEdges[3], false) || first.TopViewEdges[2].OnLineSegment(second.TopViewEdges[2], second.TopViewEdges[3], false) || first.TopViewEdges[3].OnLineSegment(second.TopViewEdges[2], second.TopViewEdges[3], false))
							{
								if (!baseObjectCollList.Contains(second))
								{
									bool notLinked = true;
									foreach (IntersectionWall intersectedWall in second.intersectedWalls)
									{
										if (intersectedWall.WallGuid == wall.ObjectGuid)
										{
											notLinked = false;
											break;
										}
									}
									if (notLinked)
									{
										baseObjectCollList.Add(second);
									}
								}
							}
							else if (second.TopViewEdges[0].OnLineSegment(first.TopViewEdges[0], first.TopViewEdges[1], false) || second.TopViewEdges[1].OnLineSegment(first.TopViewEdges[0], first.TopViewEdges[1], false) || second.TopViewEdges[2].OnLineSegment(first.TopViewEdges[0], first.TopViewEdges[1], false) || second.TopViewEdges[3].OnLineSegment(first.TopViewEdges[0], first.TopViewEdges[1], false))
							{
								if (!baseObjectCollList.Contains(second))
								{
									bool notLinked = true;
									foreach (IntersectionWall intersectedWall in second.intersectedWalls)
									{
										if (intersectedWall.WallGuid == wall.ObjectGuid)
										{
											notLinked = false;
											break;
										}
									}
									if (notLinked)
									{
										baseObjectCollList.Add(second);
									}
								}
							}
							else if (second.TopViewEdges[0].OnLineSegment(first.TopViewEdges[2], first.TopViewEdges[3], false) || second.TopViewEdges[1].OnLineSegment(first.TopViewEdges[2], first.TopViewEdges[3], false) || second.TopViewEdges[2].OnLineSegment(first.TopViewEdges[2], first.TopViewEdges[3], false) || second.TopViewEdges[3].OnLineSegment(first.TopViewEdges[2], first.TopViewEdges[3], false))
							{
								if (!baseObjectCollList.Contains(second))
								{
									bool notLinked = true;
									foreach (IntersectionWall intersectedWall in second.intersectedWalls)
									{
										if (intersectedWall.WallGuid == wall.ObjectGuid)
										{
											notLinked = false;
											break;
										}
									}
									if (notLinked)
									{
										baseObjectCollList.Add(second);
									}
								}
							}
						}
					}
					continue;
				}
			}
			// Removal happens only here, after all enumeration of walls has finished.
			foreach (IBaseObject item12 in baseObjectCollList)
			{
				BaseWall removed = (BaseWall)item12;
				walls.Remove(removed);
			}
		}
	}
}
