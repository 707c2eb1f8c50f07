/*
 * Decides how two walls that meet at their ends are joined in the top view, for four kinds of
 * meeting, and updates both walls' side segments to match. Each method looks at which end of each
 * wall is involved (Beginning or End), tests that end's corners in TopViewEdgesIntersected against
 * the other wall's corners or end edge, and, on a match, clears the side segment lists tied to
 * that end before handing pairs of WallSegment values to F or U. Each method returns true once a
 * branch has matched. It returns false otherwise, and nothing on either wall is changed then. YL,
 * UL and IL share one layout of sides, indexes and flags. PL also reaches segments 1 and 3, and
 * passes a segment endpoint instead of a computed intersection.
 */
using Brivelin.CaltaRa.Catalog;
using Brivelin.CyCore;
using Brivelin.CyCore.QueryStructs;
using Brivelin.CyMath;
using Brivelin.CyMath.Associations;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyMath.Primitives;
using Brivelin.CyMath.Shapes;
using Brivelin.BridaRen;
using Brivelin.PrilaZo;
using Brivelin.CyVisu.Models;

namespace Brivelin.CaltaRa.Elements.Wall
{
	public sealed partial class WallIntersector
	{
		/// <summary>
		/// Accepts the meeting when any one of four corner pairs at the touching ends is NearEqual,
		/// crossed pairs included. For a matched pair it clears the two end sides, then pairs
		/// segment 0 and segment 2 of each wall and intersects their lines. F is called only for
		/// pairs that yield a hit.
		/// </summary>
		private static bool YL(BaseWall wall, IntersectionLocation wallLocation, BaseWall otherWall, IntersectionLocation otherLocation)
		{
			// Only Beginning and End are handled. For any other value of either location, control
			// falls through to the final return false.
			if (wallLocation != IntersectionLocation.Beginning)
			{
				if (wallLocation == IntersectionLocation.End)
				{
					if (otherLocation == IntersectionLocation.Beginning)
					{
						// Wall at End uses its corners 1 and 2, and other at Beginning uses its
						// corners 0 and 3. For example, if wall corner 1 and other corner 0 are
						// both at (5,0), the first term is true even when corners 2 and 3 are far
						// apart.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[0]) || wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[3]) || wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[3]) || wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[0]))
						{
							// A wall at End always has side 1 cleared and a wall at Beginning side
							// 3, here and in every branch of YL, UL and IL. The clears run before
							// any F call, so later calls see the emptied lists.
							wall.WallSides[1].Segments.Clear();
							otherWall.WallSides[3].Segments.Clear();
							// The flag follows the end, not the wall: at End, segment 0 gets false
							// and segment 2 gets true; at Beginning it is the reverse. The other
							// wall follows the same rule with its own location.
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
							// When the walls meet at opposite ends (End with Beginning), segment 0
							// is paired with segment 0 and 2 with 2. If the two lines give no hit,
							// this pair is skipped and the method still returns true.
							Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
							if (intersection.Hit)
							{
								WallIntersector.F(wallSegment, otherSegment, intersection.IntersectionPoint);
							}
							// The second pair is passed to F in the reverse order, other wall's
							// segment first, unlike the first pair above.
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
							intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
							if (intersection.Hit)
							{
								WallIntersector.F(otherSegment2, wallSegment2, intersection.IntersectionPoint);
							}
							// True is returned once the corner test has matched, whether or not
							// either intersection hit.
							return true;
						}
					}
					else if (otherLocation == IntersectionLocation.End && (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[2]) || wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[1]) || wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[1]) || wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[2])))
					{
						// Both walls end here, so side 1 is cleared on each. The tested pairs mix
						// corners 1 and 2 in all four combinations.
						wall.WallSides[1].Segments.Clear();
						otherWall.WallSides[1].Segments.Clear();
						// Walls meeting at the same kind of end pair segment 0 of one with segment
						// 2 of the other, and the other way round.
						WallSegment wallSegment = WallIntersector.F(wall, 0, false);
						WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
						Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
						if (intersection.Hit)
						{
							WallIntersector.F(wallSegment, otherSegment, intersection.IntersectionPoint);
						}
						WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
						WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
						intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
						if (intersection.Hit)
						{
							WallIntersector.F(otherSegment2, wallSegment2, intersection.IntersectionPoint);
						}
						return true;
					}
				}
			}
			else if (otherLocation == IntersectionLocation.Beginning)
			{
				// Both walls begin here, so corners 0 and 3 of each are compared in all four
				// combinations.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[3]) || wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[0]) || wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[0]) || wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[3]))
				{
					// Side 3 goes with Beginning, so both walls lose side 3 here.
					wall.WallSides[3].Segments.Clear();
					otherWall.WallSides[3].Segments.Clear();
					// With the wall at Beginning, segment 0 takes true and segment 2 takes false,
					// mirroring the End branches.
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, false);
					Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
					if (intersection.Hit)
					{
						// In both Beginning branches the first F call takes the other wall's
						// segment first and the second takes the wall's segment first. This is the
						// reverse of the End branches.
						WallIntersector.F(otherSegment, wallSegment, intersection.IntersectionPoint);
					}
					WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, true);
					intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
					if (intersection.Hit)
					{
						WallIntersector.F(wallSegment2, otherSegment2, intersection.IntersectionPoint);
					}
					return true;
				}
			}
			else if (otherLocation == IntersectionLocation.End && (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[1]) || wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[2]) || wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[2]) || wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[1])))
			{
				// Beginning meeting End: the wall's corners 0 and 3 are tested against the other
				// wall's corners 1 and 2. Side 3 is cleared on the wall and side 1 on the other.
				wall.WallSides[3].Segments.Clear();
				otherWall.WallSides[1].Segments.Clear();
				// Opposite ends again, so segment 0 pairs with 0 and 2 with 2, each with opposite
				// flags.
				WallSegment wallSegment = WallIntersector.F(wall, 0, true);
				WallSegment otherSegment = WallIntersector.F(otherWall, 0, false);
				Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
				if (intersection.Hit)
				{
					WallIntersector.F(otherSegment, wallSegment, intersection.IntersectionPoint);
				}
				WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
				WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, true);
				intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
				if (intersection.Hit)
				{
					WallIntersector.F(wallSegment2, otherSegment2, intersection.IntersectionPoint);
				}
				return true;
			}
			// Reached when the locations are not Beginning or End, or when no corner test matched.
			// Neither wall has been changed.
			return false;
		}

		/// <summary>
		/// Stricter than YL: both straight corner pairs at the touching ends must be NearEqual,
		/// with hq passed as an extra argument, and the crossed pairs are not tried. The sides,
		/// indexes, flags and argument order match YL exactly, but each pair goes to U with no line
		/// intersection computed.
		/// </summary>
		private static bool UL(BaseWall wall, IntersectionLocation wallLocation, BaseWall otherWall, IntersectionLocation otherLocation)
		{
			if (wallLocation != IntersectionLocation.Beginning)
			{
				if (wallLocation == IntersectionLocation.End)
				{
					if (otherLocation == IntersectionLocation.Beginning)
					{
						// Both terms are required. For example, wall corner 1 at (5,0) with other
						// corner 0 at (5,0) and wall corner 2 at (5,2) with other corner 3 at
						// (5,2) matches. If only the first pair matches, this returns false, while
						// YL would accept it.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq) && wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq))
						{
							wall.WallSides[1].Segments.Clear();
							otherWall.WallSides[3].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
							// U is called without a hit check, so both pairs are always passed
							// once the corners match.
							WallIntersector.U(wallSegment, otherSegment);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
							// Same reversed order as in YL for the second pair at an End branch.
							WallIntersector.U(otherSegment2, wallSegment2);
							return true;
						}
					}
					else if (otherLocation == IntersectionLocation.End && wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq) && wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq))
					{
						// End meeting End: wall corner 1 must match other corner 2 and wall corner
						// 2 must match other corner 1.
						wall.WallSides[1].Segments.Clear();
						otherWall.WallSides[1].Segments.Clear();
						WallSegment wallSegment = WallIntersector.F(wall, 0, false);
						WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
						WallIntersector.U(wallSegment, otherSegment);
						WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
						WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
						WallIntersector.U(otherSegment2, wallSegment2);
						return true;
					}
				}
			}
			else if (otherLocation == IntersectionLocation.Beginning)
			{
				// Beginning meeting Beginning: corner 0 matches 3 and corner 3 matches 0.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq) && wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq))
				{
					wall.WallSides[3].Segments.Clear();
					otherWall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, false);
					// Other wall's segment first for the first pair, matching YL's Beginning
					// branches.
					WallIntersector.U(otherSegment, wallSegment);
					WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, true);
					WallIntersector.U(wallSegment2, otherSegment2);
					return true;
				}
			}
			else if (otherLocation == IntersectionLocation.End && wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq) && wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq))
			{
				// Beginning meeting End: wall corners 0 and 3 must match other corners 1 and 2, in
				// that order.
				wall.WallSides[3].Segments.Clear();
				otherWall.WallSides[1].Segments.Clear();
				WallSegment wallSegment = WallIntersector.F(wall, 0, true);
				WallSegment otherSegment = WallIntersector.F(otherWall, 0, false);
				WallIntersector.U(otherSegment, wallSegment);
				WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
				WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, true);
				WallIntersector.U(wallSegment2, otherSegment2);
				return true;
			}
			// Same fall-through rule as YL: no match or an unhandled location leaves both walls
			// unchanged.
			return false;
		}

		/// <summary>
		/// Accepts the meeting when either corner of the wall's touching end lies on the other
		/// wall's end edge, which suits a wall end that touches the other end face part way along.
		/// Once accepted, the body is the same as in YL.
		/// </summary>
		private static bool IL(BaseWall wall, IntersectionLocation wallLocation, BaseWall otherWall, IntersectionLocation otherLocation)
		{
			if (wallLocation != IntersectionLocation.Beginning)
			{
				if (wallLocation == IntersectionLocation.End)
				{
					if (otherLocation == IntersectionLocation.Beginning)
					{
						// The wall's corners come from TopViewEdgesIntersected, but the other
						// wall's edge is taken from TopViewEdges, corners 0 to 3 for its
						// Beginning. Only the wall's corners are tested against the other's edge,
						// not the reverse, so swapping the two walls can change the result.
						if (wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdges[0], otherWall.TopViewEdges[3], false) || wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdges[0], otherWall.TopViewEdges[3], false))
						{
							// From here each branch clears the same sides and issues the same
							// paired calls as the matching branch of YL.
							wall.WallSides[1].Segments.Clear();
							otherWall.WallSides[3].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
							// A miss skips F for this pair, but the method still returns true.
							Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
							if (intersection.Hit)
							{
								WallIntersector.F(wallSegment, otherSegment, intersection.IntersectionPoint);
							}
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
							intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
							if (intersection.Hit)
							{
								WallIntersector.F(otherSegment2, wallSegment2, intersection.IntersectionPoint);
							}
							return true;
						}
					}
					else if (otherLocation == IntersectionLocation.End && (wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdges[1], otherWall.TopViewEdges[2], false) || wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdges[1], otherWall.TopViewEdges[2], false)))
					{
						wall.WallSides[1].Segments.Clear();
						otherWall.WallSides[1].Segments.Clear();
						WallSegment wallSegment = WallIntersector.F(wall, 0, false);
						WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
						Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
						if (intersection.Hit)
						{
							WallIntersector.F(wallSegment, otherSegment, intersection.IntersectionPoint);
						}
						WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
						WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
						intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
						if (intersection.Hit)
						{
							WallIntersector.F(otherSegment2, wallSegment2, intersection.IntersectionPoint);
						}
						return true;
					}
				}
			}
			else if (otherLocation == IntersectionLocation.Beginning)
			{
				// Wall at Beginning tests its corners 0 and 3 against the other's Beginning edge,
				// corners 0 to 3.
				if (wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdges[0], otherWall.TopViewEdges[3], false) || wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdges[0], otherWall.TopViewEdges[3], false))
				{
					wall.WallSides[3].Segments.Clear();
					otherWall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, false);
					Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
					if (intersection.Hit)
					{
						WallIntersector.F(otherSegment, wallSegment, intersection.IntersectionPoint);
					}
					WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, true);
					intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
					if (intersection.Hit)
					{
						WallIntersector.F(wallSegment2, otherSegment2, intersection.IntersectionPoint);
					}
					return true;
				}
			}
			else if (otherLocation == IntersectionLocation.End && (wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdges[1], otherWall.TopViewEdges[2], false) || wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdges[1], otherWall.TopViewEdges[2], false)))
			{
				// Beginning meeting End: wall corners 0 and 3 against the other's End edge,
				// corners 1 to 2.
				wall.WallSides[3].Segments.Clear();
				otherWall.WallSides[1].Segments.Clear();
				WallSegment wallSegment = WallIntersector.F(wall, 0, true);
				WallSegment otherSegment = WallIntersector.F(otherWall, 0, false);
				Intersection2.LineIntersectionResult intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment, (Line2)otherSegment);
				if (intersection.Hit)
				{
					WallIntersector.F(otherSegment, wallSegment, intersection.IntersectionPoint);
				}
				WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
				WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, true);
				intersection = Intersection2.IntersectionTwoLines((Line2)wallSegment2, (Line2)otherSegment2);
				if (intersection.Hit)
				{
					WallIntersector.F(wallSegment2, otherSegment2, intersection.IntersectionPoint);
				}
				return true;
			}
			// False means neither corner of the wall's end lies on the other's end edge, or a
			// location was not Beginning or End.
			return false;
		}

		/// <summary>
		/// Handles ends that share only one corner. Each location pair has six tests, tried in
		/// order, and the first match wins. The first two tests compare the crossed corner pairs
		/// that UL never compares, and they clear nothing. The last four take one of UL's straight
		/// pairs and also need a corner of one end to lie on the other end's edge. In each of
		/// these, only the wall whose corner lies on the other's edge has its end side cleared. No
		/// intersection is computed: F always gets an endpoint, p1 or p2, of one of the two
		/// segments it is given.
		/// </summary>
		private static bool PL(BaseWall wall, IntersectionLocation wallLocation, BaseWall otherWall, IntersectionLocation otherLocation)
		{
			if (wallLocation != IntersectionLocation.Beginning)
			{
				if (wallLocation == IntersectionLocation.End)
				{
					if (otherLocation == IntersectionLocation.Beginning)
					{
						// Crossed pair only, with nothing cleared. For example, wall corner 1 at
						// (4,0) and other corner 3 at (4,0) reach this branch, and the later tests
						// are never tried for that input.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq))
						{
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							// Only PL reaches segments 1 and 3, and it always passes true for
							// them. Segments 0 and 2 keep the flag rule used in YL.
							WallSegment otherSegment = WallIntersector.F(otherWall, 3, true);
							// The point passed is the wall segment's own p2, not an intersection.
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
							// The second call passes the other segment's p2.
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
						// The other crossed pair. The meeting point here is taken from p1 of the
						// second segment in each call.
						if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq))
						{
							WallSegment wallSegment = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
							WallIntersector.F(wallSegment, otherSegment, otherSegment.p1);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 3, true);
							WallIntersector.F(otherSegment2, wallSegment2, wallSegment2.p1);
							return true;
						}
						// Straight pair plus containment: wall corner 1 matches other corner 0,
						// and wall corner 2 lies on the other's end edge between its corners 0 and
						// 3. The wall's own end side is the one cleared.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq) && wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
						{
							wall.WallSides[1].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 3, true);
							WallIntersector.F(otherSegment2, wallSegment2, wallSegment2.p1);
							return true;
						}
						// Same matched corner, but here the other wall's corner 3 lies on the
						// wall's end edge, so the other wall's side 3 is cleared instead.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
						{
							otherWall.WallSides[3].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
						// Mirror of the test at 305 for the other straight pair, corner 2 with
						// corner 3, with wall corner 1 on the other's edge.
						if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq) && wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
						{
							wall.WallSides[1].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 3, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
						// Mirror of the test at 316: other corner 0 lies on the wall's end edge,
						// so the other wall loses side 3.
						if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
						{
							otherWall.WallSides[3].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
							WallIntersector.F(wallSegment, otherSegment, otherSegment.p1);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
					}
					else if (otherLocation == IntersectionLocation.End)
					{
						// End meeting End, crossed pair 1 with 1. UL compares 1 with 2 instead.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq))
						{
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 1, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
						// Crossed pair 2 with 2. Here segment 1 of the wall and segment 2 of the
						// other take the wall segment's p2.
						if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq))
						{
							WallSegment wallSegment = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 1, true);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
						// Straight pair 1 with 2, with wall corner 2 on the other's End edge
						// (corners 1 to 2). Wall side 1 is cleared.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq) && wall.TopViewEdgesIntersected[2].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
						{
							wall.WallSides[1].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 1, true);
							WallIntersector.F(otherSegment2, wallSegment2, wallSegment2.p1);
							return true;
						}
						// Same pair, but other corner 1 lies on the wall's End edge, so other side
						// 1 is cleared.
						if (wall.TopViewEdgesIntersected[1].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
						{
							otherWall.WallSides[1].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
						// Straight pair 2 with 1, with wall corner 1 on the other's edge. Wall
						// side 1 is cleared.
						if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq) && wall.TopViewEdgesIntersected[1].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
						{
							wall.WallSides[1].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 0, false);
							WallSegment otherSegment = WallIntersector.F(otherWall, 1, true);
							WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
						// Same pair with other corner 2 on the wall's edge. Other side 1 is
						// cleared, and the first call takes p1 of the other segment.
						if (wall.TopViewEdgesIntersected[2].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[1], wall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
						{
							otherWall.WallSides[1].Segments.Clear();
							WallSegment wallSegment = WallIntersector.F(wall, 1, true);
							WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
							WallIntersector.F(wallSegment, otherSegment, otherSegment.p1);
							WallSegment wallSegment2 = WallIntersector.F(wall, 2, true);
							WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
							WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
							return true;
						}
					}
				}
			}
			else if (otherLocation == IntersectionLocation.Beginning)
			{
				// Beginning meeting Beginning, crossed pair 0 with 0, nothing cleared. Segments 3
				// of both walls are used here.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq))
				{
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 3, true);
					WallIntersector.F(otherSegment, wallSegment, otherSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, true);
					WallIntersector.F(wallSegment2, otherSegment2, wallSegment2.p2);
					return true;
				}
				// Crossed pair 3 with 3, pairing the wall's segment 2 and the other's segment 3.
				if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq))
				{
					WallSegment wallSegment = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment = WallIntersector.F(otherWall, 3, true);
					WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
					WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
					return true;
				}
				// Straight pair 0 with 3, with wall corner 3 on the other's Beginning edge
				// (corners 0 to 3). Wall side 3 is cleared.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq) && wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
				{
					wall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, false);
					WallIntersector.F(otherSegment, wallSegment, otherSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 3, true);
					WallIntersector.F(wallSegment2, otherSegment2, wallSegment2.p2);
					return true;
				}
				// Same pair with other corner 0 on the wall's edge. Other side 3 is cleared.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[3], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[0].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
				{
					otherWall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, false);
					WallIntersector.F(otherSegment, wallSegment, otherSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, true);
					WallIntersector.F(wallSegment2, otherSegment2, otherSegment2.p1);
					return true;
				}
				// Straight pair 3 with 0, with wall corner 0 on the other's edge. Wall side 3 is
				// cleared.
				if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq) && wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[0], otherWall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
				{
					wall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
					WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 3, true);
					WallIntersector.F(otherSegment2, wallSegment2, wallSegment2.p1);
					return true;
				}
				// Same pair with other corner 3 on the wall's edge. Other side 3 is cleared.
				if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[0], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[3].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
				{
					otherWall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment = WallIntersector.F(otherWall, 0, true);
					WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, false);
					WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
					return true;
				}
			}
			else if (otherLocation == IntersectionLocation.End)
			{
				// Beginning meeting End, crossed pair 0 with 2, nothing cleared.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq))
				{
					WallSegment wallSegment = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
					WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 1, true);
					WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
					return true;
				}
				// Crossed pair 3 with 1. The first call takes the other wall's segment 0 first.
				if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq))
				{
					WallSegment wallSegment = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 0, false);
					WallIntersector.F(otherSegment, wallSegment, otherSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 1, true);
					WallIntersector.F(wallSegment2, otherSegment2, wallSegment2.p2);
					return true;
				}
				// Straight pair 0 with 1, with wall corner 3 on the other's End edge (corners 1 to
				// 2). Wall side 3 is cleared.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq) && wall.TopViewEdgesIntersected[3].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
				{
					wall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 0, false);
					WallIntersector.F(otherSegment, wallSegment, otherSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 1, true);
					WallIntersector.F(wallSegment2, otherSegment2, wallSegment2.p2);
					return true;
				}
				// Same pair with other corner 2 on the wall's Beginning edge. Other side 1 is
				// cleared.
				if (wall.TopViewEdgesIntersected[0].NearEqual(otherWall.TopViewEdgesIntersected[1], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[2].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
				{
					otherWall.WallSides[1].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment = WallIntersector.F(otherWall, 0, false);
					WallIntersector.F(otherSegment, wallSegment, otherSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 2, true);
					WallIntersector.F(wallSegment2, otherSegment2, otherSegment2.p1);
					return true;
				}
				// Straight pair 3 with 2, with wall corner 0 on the other's edge. Wall side 3 is
				// cleared.
				if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq) && wall.TopViewEdgesIntersected[0].OnLineSegment(otherWall.TopViewEdgesIntersected[1], otherWall.TopViewEdgesIntersected[2], false, WallIntersector.hq))
				{
					wall.WallSides[3].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
					WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 0, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 1, true);
					WallIntersector.F(otherSegment2, wallSegment2, wallSegment2.p1);
					return true;
				}
				// Same pair with other corner 1 on the wall's edge. Other side 1 is cleared.
				if (wall.TopViewEdgesIntersected[3].NearEqual(otherWall.TopViewEdgesIntersected[2], WallIntersector.hq) && otherWall.TopViewEdgesIntersected[1].OnLineSegment(wall.TopViewEdgesIntersected[0], wall.TopViewEdgesIntersected[3], false, WallIntersector.hq))
				{
					otherWall.WallSides[1].Segments.Clear();
					WallSegment wallSegment = WallIntersector.F(wall, 2, false);
					WallSegment otherSegment = WallIntersector.F(otherWall, 2, true);
					WallIntersector.F(wallSegment, otherSegment, wallSegment.p2);
					WallSegment wallSegment2 = WallIntersector.F(wall, 3, true);
					WallSegment otherSegment2 = WallIntersector.F(otherWall, 0, false);
					WallIntersector.F(otherSegment2, wallSegment2, otherSegment2.p2);
					return true;
				}
			}
			// No single-corner or contained match was found, or a location was not Beginning or
			// End. Both walls are left as they were.
			return false;
		}
	}
}
