/*
 * Joins a wall to the walls it meets on a foil by rebuilding the top-view outlines at each
 * junction. AddOneWall is the entry point. It clears the wall's intersection list and gets the
 * walls it hits from ReportIntersections. It then rebuilds any fixed joins and checks end points,
 * and passes each junction location (Between, Beginning, End) through CheckNeighbors1, which hands
 * groups of several walls to CheckAndChangeIntersetionAdded. Walls touched along the way collect
 * in the caller's affectedWalls; these have their lengths adjusted and their joined outlines
 * cleaned, or replaced by the plain outline when fewer than four points remain. RemoveOneWallEx
 * and UpdateOneWall rejoin every wall on the foil through AddOneWall, and all of them share the
 * static INTERSECT_TOLERANCE_EX that the latest AddOneWall call set.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyRoof;
using System.Collections;

namespace Torvolio.CaltaRa.Elements.Wall
{
	public sealed partial class WallIntersector
	{
		/// <summary>
		/// Default tolerance passed by the AddOneWall overloads whose callers give none.
		/// </summary>
		private static readonly double INTERSECT_TOLERANCE = 0.001;
        /// <summary>
        /// Tolerance for removing duplicate outline points. Every call of the full AddOneWall
        /// overwrites it, so it holds whatever the latest call passed, for all callers.
        /// </summary>
        private static double INTERSECT_TOLERANCE_EX = INTERSECT_TOLERANCE;

		#region Private Static Methods
		/// <summary>
		/// Joins wallPerpendicular with the walls in ordered that meet it at locPerpendicular, and
		/// changes ordered in place. A single wall gets a direct perpendicular join. With several
		/// walls, a Between location removes groups of walls pass by pass. Any other location walks
		/// the walls around the junction in a do-while loop and joins each pair in turn.
		/// </summary>
		private static void CheckAndChangeIntersetionAdded(
			BaseWall wallPerpendicular,
			BaseObjectCollList ordered,
			IntersectionLocation locPerpendicular)
		{
			#region Parameter pre check
			// Nothing can be joined without a list or a known location.
			if(ordered == null || locPerpendicular == IntersectionLocation.None)
			{
				return;
			}
			#endregion
			
			#region Wall Intersect Manager
			// A lone wall needs no ordering. It is joined directly, and both outlines are rebuilt
			// only if the join reports a change.
			if(ordered.Count == 1)
			{
				BaseWall wall = (BaseWall)ordered[0];
				IntersectionLocation loc_w = GetIntersectionLocationW1W2(wall, wallPerpendicular);

				if(ManagePerpendicularIntersection(wallPerpendicular, locPerpendicular, wall, loc_w))
				{
					wallPerpendicular.BuildEdgesFromSegments(false);
					wall.BuildEdgesFromSegments(false);
				}
			}
			else
			{
                // Side segments 0 and 2 of wallPerpendicular are required before any join of
                // several walls; without either, nothing is done.
                if (!WallHasSideSegments(wallPerpendicular, 0) || !WallHasSideSegments(wallPerpendicular, 2))
				{
					return;
				}

				bool inLoop = true;
				BaseObjectCollList cur = new BaseObjectCollList();
				// Each pass collects into cur the walls of ordered that share a junction with a
				// neighbor which also crosses wallPerpendicular in its middle. It removes them
				// from ordered and joins them. The loop ends after a pass that collects nothing.
				if(locPerpendicular == IntersectionLocation.Between)
				{
					while(inLoop)
					{
						foreach(IBaseObject bobj in ordered)
						{
							BaseWall wall = (BaseWall)bobj;
							IntersectionLocation loc_w = GetIntersectionLocationW1W2(wall, wallPerpendicular);
							foreach(IntersectionWall iw in wall.intersectedWalls)
							{
								// The entry pointing back at wallPerpendicular is not a neighbor.
								if(iw.WallGuid == wallPerpendicular.ObjectGuid)
								{
									continue;
								}
								// A neighbor counts only if it is joined at the same location on
								// this wall and itself meets wallPerpendicular in its middle; then
								// both walls are grouped.
								if(iw.Location == loc_w)
								{
									BaseWall neighbor = wallPerpendicular.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
									IntersectionLocation loc_nw = GetIntersectionLocationW1W2(neighbor, wallPerpendicular);
									if(loc_nw == IntersectionLocation.Between)
									{
										AddWallToList(wall, cur);
										AddWallToList(neighbor, cur);
									}
								}
							}
						}
						// When no pair was found, the first remaining wall is taken on its own.
						// With ordered empty, cur stays empty and the loop stops.
						if(cur.Count == 0 && ordered.Count > 0)
						{
							AddWallToList((BaseWall)ordered[0], cur);
						}

						foreach(IBaseObject obj in cur)
						{
							BaseWall wall = (BaseWall)obj;
							ordered.Remove(wall);
						}

						if(cur.Count == 0)
						{
							inLoop = false;
						}
						else if(cur.Count == 1)
						{
							// One wall: the main Between join is tried first, then the alternative
							// join. Outlines are rebuilt only when one of them reports a change.
							BaseWall wall = (BaseWall)cur[0];
							IntersectionLocation loc_w = GetIntersectionLocationW1W2(wall, wallPerpendicular);

							if(ManageBetweenIntersection(wall, loc_w, wallPerpendicular, locPerpendicular))
							{
								wallPerpendicular.BuildEdgesFromSegments(false);
								wall.BuildEdgesFromSegments(false);
							}
							else
							{
								if(ManageBetweenIntersectionAlternative(wall, loc_w, wallPerpendicular, locPerpendicular))
								{
									wallPerpendicular.BuildEdgesFromSegments(false);
									wall.BuildEdgesFromSegments(false);
								}
							}

						}
						else
						{
							// Two or more walls crossing together are passed on as one parallel
							// group.
							ManageParallelIntersection(wallPerpendicular, locPerpendicular, cur);
						}
						// cur is reused by the next pass, so it must be emptied here.
						cur.Clear();
					}
				}
				else
				{
					// colC starts empty and is passed to every GetNextWall call during the walk
					// below. Walls are added to it and removed from it as the walk goes.
					BaseObjectCollList colC = new BaseObjectCollList();

                    ConnectIntersectedWallsIfDont(wallPerpendicular, ordered);

					bool haveIntersectBetween = false; 
					BaseWall intersectedWallBtw = null;
					// Finds the first wall in ordered that wallPerpendicular meets in its middle.
					foreach(IBaseObject obj in ordered)
					{
						BaseWall wall = (BaseWall)obj;
						IntersectionLocation loc_p = GetIntersectionLocationW1W2(wall, wallPerpendicular);
						if(loc_p == IntersectionLocation.Between)
						{
							intersectedWallBtw = wall;
							break;
						}
					}
					
					if(intersectedWallBtw != null)
					{
						// Checks whether any other wall in ordered also meets that wall in its
						// middle. If so, the whole group is joined as parallel walls and the walk
						// is skipped.
						foreach(IBaseObject obj in ordered)
						{
							BaseWall wall = (BaseWall)obj;
							if(wall == wallPerpendicular || wall == intersectedWallBtw)
							{
								continue;
							}

							IntersectionLocation loc_p = GetIntersectionLocationW1W2(intersectedWallBtw, wall);
							if(loc_p == IntersectionLocation.Between)
							{
								haveIntersectBetween = true;
								break;
							}
						}
					}

					if(haveIntersectBetween)
					{
						ManageParallelIntersection(wallPerpendicular, locPerpendicular, ordered);
						return;
					}
					else if(intersectedWallBtw != null)
					{
						// Otherwise wallPerpendicular is joined into the middle of that wall.
						// Processing then goes on with ordered, which still contains that wall.
						bool modify = ManageBetweenIntersection(wallPerpendicular, locPerpendicular, intersectedWallBtw, IntersectionLocation.Between);
						if(modify)
						{
							wallPerpendicular.BuildEdgesFromSegments(false);
							intersectedWallBtw.BuildEdgesFromSegments(false);
						}
					}
					else
					{
						// With no middle hit, wallPerpendicular itself becomes one of the walls
						// walked around the junction.
						ordered.Add(wallPerpendicular);
					}

					// haveTwoWalls becomes true if any two walls in ordered share a fixed join.
					// The break leaves only the inner loop, so the outer loop keeps checking.
					bool haveTwoWalls = false;
					foreach(BaseWall wall1 in ordered)
					{
						foreach(BaseWall wall2 in ordered)
						{
							if(wall1 != wall2)
							{
								if(WallHasFixedIntersection(wall1, wall2))
								{
									haveTwoWalls = true;
									break;
								}			
							}
						}
					}

					// A list of one wall gets the direct perpendicular join, and the method ends
					// here.
					if(ordered.Count == 1)
					{
						BaseWall wall = (BaseWall)ordered[0];
						IntersectionLocation loc_w = GetIntersectionLocationW1W2(wall, wallPerpendicular);

						if(ManagePerpendicularIntersection(wallPerpendicular, locPerpendicular, wall, loc_w))
						{
							wallPerpendicular.BuildEdgesFromSegments(false);
							wall.BuildEdgesFromSegments(false);
						}

						return;
					}
					
					// The walk starts at the first wall of ordered. Its location toward the second
					// wall is looked up with the flag true and then false. If both give None, the
					// walk starts from wallPerpendicular at locPerpendicular instead.
					BaseWall W1 = ordered[0] as BaseWall;
					BaseWall W2 = ordered[1] as BaseWall;
					IntersectionLocation a1 = GetIntersectionLocation(W1, W2, ordered, true);
					if(a1 == IntersectionLocation.None || a1 == IntersectionLocation.Between)
					{
						a1 = GetIntersectionLocation(W1, W2, ordered, false);
					}
					if(a1 == IntersectionLocation.None)
					{
						W1 = wallPerpendicular;
						a1 = locPerpendicular;
					}

					IntersectionLocation a2 = IntersectionLocation.None;
					
					// WS marks the starting wall; the walk stops when it comes back to it.
					BaseWall WS = W1;
					
					Poly2List dbgPolyW1 = new Poly2List();
					// tcounter counts steps and stops the walk after ordered.Count + 1 steps even
					// if WS is never reached again. Example: with 3 walls the walk breaks once
					// tcounter reaches 4.
					int tcounter = 0;
					// whileFirstOcc is true only until the end of the first step, or until a
					// Between join clears it earlier. While it is true, W1 is removed from colC
					// after the step.
					bool whileFirstOcc = true;

					do
					{
						// Each step asks for the wall after W1 at location a1. When none is left,
						// the walk ends.
						W2 = GetNextWall(W1, a1, ordered, colC, true);
						
						if(W2 == null)
						{
							break;
						}

						// A pair already linked by a fixed join is left as it is; only other pairs
						// are rejoined.
						if(!WallHasFixedIntersection(W1, W2))
						{
							// When the group has a fixed join, locations come straight from the
							// first lookup. Otherwise, each side falls back to the second lookup
							// and then to the two-wall lookup whenever the result is None or
							// Between.
							if(haveTwoWalls)
							{
								a1 = GetIntersectionLocation(W1, W2, ordered, true);
								a2 = GetIntersectionLocation(W2, W1, ordered, true);
							}
							else
							{
								a1 = GetIntersectionLocation(W1, W2, ordered, true);
								if(a1 == IntersectionLocation.None || a1 == IntersectionLocation.Between)
								{
									a1 = GetIntersectionLocation(W1, W2, ordered, false);
								}
								if(a1 == IntersectionLocation.None || a1 == IntersectionLocation.Between)
								{
									a1 = GetIntersectionLocationW1W2(W1, W2);
								}

								a2 = GetIntersectionLocation(W2, W1, ordered, true);
								if(a2 == IntersectionLocation.None || a2 == IntersectionLocation.Between)
								{
									a2 = GetIntersectionLocation(W2, W1, ordered, false);
								}
								if(a2 == IntersectionLocation.None || a2 == IntersectionLocation.Between)
								{
									a2 = GetIntersectionLocationW1W2(W2, W1);
								}
							}

							// Between on either side means one wall ends in the middle of the
							// other, so the pair gets the perpendicular join. Every other pair
							// gets the sloped join, and a failed sloped join stops the walk.
							if(a1 == IntersectionLocation.Between || a2 == IntersectionLocation.Between)
							{
								if(ManagePerpendicularIntersection(W1, a1, W2, a2))
								{
									// When W2 is met in its middle, W1 is recorded in colC.
									if(a2 == IntersectionLocation.Between)
									{
										whileFirstOcc = false;
										AddWallToList(W1, colC);
									}
									// When W1 is met in its middle, W1 is dropped from colC and
									// the walk skips ahead past W2. If nothing follows W2, the
									// method returns at once.
									if(a1 == IntersectionLocation.Between)
									{
										colC.Remove(W1);
										whileFirstOcc = false;
										W2 = GetNextWall(W2, a2, ordered, colC, true);

										if(W2 == null)
										{
											return;
										}

									}
								}
							}
							else
							{
								if(!ManageSlopedIntersection(W1, W2, a1, a2, true, false))
								{
									break;
								}
							}
							
							// Both outlines are rebuilt after any join in this step, even when the
							// perpendicular join reported no change.
							W1.BuildEdgesFromSegments(false);
							W2.BuildEdgesFromSegments(false);

							if(tcounter == 0)
							{		
							    dbgPolyW1.Add(W1.TopViewEdgesIntersected);
							}
							dbgPolyW1.Add(W2.TopViewEdgesIntersected);
						}

						if(whileFirstOcc)
						{
							colC.Remove(W1);
						}
						
						tcounter++;

						if(tcounter > ordered.Count)
						{
							break;
						}

						whileFirstOcc = false;
						// The current W2 and its location become the starting wall and location of
						// the next step.
						W1 = W2;
						a1 = a2;
						
					}while(W1 != WS);
				}
			}
			
			#endregion
		}

		/// <summary>
		/// Handles each wall that w meets in its middle but that does not meet w in its middle. It
		/// looks through that wall's list for entries that w's list also contains. Such a neighbor
		/// is given the middle wall when it meets that wall in its middle but meets w elsewhere. w
		/// records the middle wall at w's own location toward the neighbor.
		/// </summary>
		private static void CheckEndPoints(BaseWall w)
		{
			BaseWall closestWall = null;
			// The loop runs over a copy because AddToIntersectedWalls below can change w's list,
			// and an ArrayList cannot be enumerated while it changes.
			ArrayList itemsCopy = new ArrayList(w.intersectedWalls);
			foreach(IntersectionWall iw in itemsCopy)
			{
				if(iw.Location == IntersectionLocation.Between)
				{
					closestWall = w.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
					if(closestWall != null)
					{
						IntersectionLocation propertyLocation = GetIntersectionLocationW1W2(closestWall, w, true); 
     		 
						if(propertyLocation != IntersectionLocation.Between)
						{
							foreach(IntersectionWall iw2 in closestWall.intersectedWalls)
							{
								if(iw2.WallGuid == w.ObjectGuid)
								{
									continue;
								}

								if(w.intersectedWalls.Contains(iw2))
								{
									BaseWall neighbor = w.Document.FindBaseObjectByGuid(iw2.WallGuid) as BaseWall;
									if(neighbor != null)
									{
										IntersectionLocation neighborLocation = GetIntersectionLocationW1W2(neighbor, closestWall);
										if(neighborLocation == IntersectionLocation.Between)
										{
                                            IntersectionLocation loc = GetIntersectionLocationW1W2(neighbor, w);
											if(loc != IntersectionLocation.Between)
											{
   											    neighbor.AddToIntersectedWalls(closestWall, loc);
											}
										}

										propertyLocation = GetIntersectionLocationW1W2(w, neighbor, true);
										if(propertyLocation != IntersectionLocation.Between)
										{
											// Once w has recorded the middle wall, that wall's
											// remaining entries are not checked.
											w.AddToIntersectedWalls(closestWall, propertyLocation);
											break;
										}
									}
								}
							}
						}	
					}
				}
			}
			
		}

		/// <summary>
		/// Joins w with the walls it lists at loc. A single such wall is joined pairwise, unless a
		/// fixed join links the two or the other wall has joining switched off at that end. Several
		/// walls are filtered the same way, plus a side-segment check, and passed together to
		/// CheckAndChangeIntersetionAdded. Walls that pass the null, fixed-join and segment checks
		/// are added to affectedWalls.
		/// </summary>
		private static void CheckNeighbors1(BaseWall w, IntersectionLocation loc, BaseObjectCollList affectedWalls)
		{
			ArrayList list = new ArrayList();
			foreach(IntersectionWall iw1 in w.intersectedWalls)
			{
				if(iw1.Location == loc)
				{
					list.Add(iw1);
				}
			}
			// No wall at this location means there is nothing to join.
			if(list.Count == 0)
			{
				return;
			}

            BaseObjectCollList superItems = new BaseObjectCollList();
            
            if(list.Count == 1)
			{
                IntersectionWall iw1 = list[0] as IntersectionWall;
                if(iw1 == null)
                {
                    return;
                }
				BaseWall closest = w.Document.FindBaseObjectByGuid(iw1.WallGuid) as BaseWall;

                if(closest == null)
				{
					return;
				}
				
                if(WallHasFixedIntersection(w, closest) )
                {
                    return;
                }

                AddWallToList(closest, affectedWalls);

                IntersectionLocation closestLocation = GetIntersectionLocationW1W2(closest, w);
                // The other wall's own flags for joining at its beginning or end are respected.
                // With that end switched off, the wall is recorded as affected but left unjoined.
                if(closestLocation == IntersectionLocation.End && !closest.intersectAtEnd)
                {
                    return;
                }
                if(closestLocation == IntersectionLocation.Beginning && !closest.intersectAtBeginning)
                {
                    return;
                }
                if(ManageWallIntersection(w, loc, closest, closestLocation))
                {
                    w.BuildEdgesFromSegments(false);
					closest.BuildEdgesFromSegments(false);
                }

				return;
			}
			else
			{
				foreach(IntersectionWall iw in list)
				{
					BaseWall closest = w.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
					if(closest == null || closest.WallSides[0].Segments.Count == 0 || closest.WallSides[2].Segments.Count == 0)
					{
						continue;
					}
					
					AddWallToList(closest, affectedWalls);

                    IntersectionLocation closestLocation = GetIntersectionLocationW1W2(closest, w);
                    if(closestLocation == IntersectionLocation.End && !closest.intersectAtEnd)
                    {
                        continue;
                    }
					if(closestLocation == IntersectionLocation.Beginning && !closest.intersectAtBeginning)
     				{
      					continue;
     				}

					superItems.Add(closest);
				}
			}
            
            CheckAndChangeIntersetionAdded(w, superItems, loc);
		}

        /// <summary>
        /// Rejoins w with the wall fixed to its beginning and the wall fixed to its end. For each,
        /// both locations come from the lookup with false, then true, then the two-argument form,
        /// taking the first that is not None. Both locations are prepared before the join. On a
        /// change, both outlines are rebuilt and both walls are recorded as affected.
        /// </summary>
        private static void CheckNeighborsBasedOnHaveFixedIntersection(BaseWall w, BaseObjectCollList affectedWalls)
        {
            //Case #1
            if(w.HasFixedIntersection(true))
            {
                BaseWall wPerp = w.FixedIntersectedWallBeginning;
                IntersectionLocation loc = GetIntersectionLocationW1W2(w, wPerp, false);
                if(loc == IntersectionLocation.None)
                {
                    loc = GetIntersectionLocationW1W2(w, wPerp, true);
                }
                if(loc == IntersectionLocation.None)
                {
                    loc = GetIntersectionLocationW1W2(w, wPerp);
                }
                IntersectionLocation locPerp = GetIntersectionLocationW1W2(wPerp, w, false);
                if(locPerp == IntersectionLocation.None)
                {
                    locPerp = GetIntersectionLocationW1W2(wPerp, w, true);
                }
                if(locPerp == IntersectionLocation.None)
                {
                    locPerp = GetIntersectionLocationW1W2(wPerp, w);
                }

                PrepareIntersectionLocation(w, loc, false);
                PrepareIntersectionLocation(wPerp, locPerp, false);

                if(ManageWallIntersection(w, loc, wPerp, locPerp))
                {
           		    w.BuildEdgesFromSegments(false);
					wPerp.BuildEdgesFromSegments(false);

                    AddWallToList(w, affectedWalls);
                    AddWallToList(wPerp, affectedWalls);
                }
            }

            //Case #2
            if(w.HasFixedIntersection(false))
            {
                BaseWall wPerp = w.FixedIntersectedWallEnd;

                Poly2List wPolys = new Poly2List();
                wPolys.Add(w.TopViewEdgesIntersected);
                wPolys.Add(wPerp.TopViewEdgesIntersected);

                IntersectionLocation loc = GetIntersectionLocationW1W2(w, wPerp, false);
                if(loc == IntersectionLocation.None)
                {
                    loc = GetIntersectionLocationW1W2(w, wPerp, true);
                }
                if(loc == IntersectionLocation.None)
                {
                    loc = GetIntersectionLocationW1W2(w, wPerp);
                }
                IntersectionLocation locPerp = GetIntersectionLocationW1W2(wPerp, w, false);
                if(locPerp == IntersectionLocation.None)
                {
                    locPerp = GetIntersectionLocationW1W2(wPerp, w, true);
                }
                if(locPerp == IntersectionLocation.None)
                {
                    locPerp = GetIntersectionLocationW1W2(wPerp, w);
                }

                PrepareIntersectionLocation(w, loc, false);
                PrepareIntersectionLocation(wPerp, locPerp, false);

                // In the end case, the two walls are connected to each other at the freshly found
                // locations before they are joined.
                w.ConnectFixedIntersection(loc, wPerp, locPerp);
                wPerp.ConnectFixedIntersection(locPerp, w, loc);

                if(ManageWallIntersection(w, loc, wPerp, locPerp))
			    {
			    	w.BuildEdgesFromSegments(false);
               		wPerp.BuildEdgesFromSegments(false);
                    
                    AddWallToList(w, affectedWalls);
                    AddWallToList(wPerp, affectedWalls);
				}
            }
        }

		#endregion

		#region Wall Update && Add

		/// <summary>
		/// This function inserts some intersection points under some conditions
		/// </summary>
		public static void AddOneWall(
			BaseWall w, 
			BFoil foil, 
			IntersectionMode intersectionMode, 
			bool breakNewWall,
			bool addAdditional,
            BaseObjectCollList affectedWalls,
            bool intersectNewHitted,
            double intersectionTolerance)
		{
            // The given tolerance becomes the shared value used by the duplicate-point cleanup
            // below and anywhere else INTERSECT_TOLERANCE_EX is read.
            INTERSECT_TOLERANCE_EX = intersectionTolerance;
			#region Pre Check
			// The wall's own IntersectionMode decides here. A wall set to Never keeps its existing
			// intersection list untouched.
			if(w.IntersectionMode == IntersectionMode.Never)
			{
				return;
			}

			if(!WallHasSideSegments(w, 0) || !WallHasSideSegments(w, 2))
			{
				return;
			}

			// The old list is discarded from here on, so a wall that adjusts only itself ends with
			// an empty list and no new joins.
			w.intersectedWalls.Clear();

			if(w.IntersectionMode == IntersectionMode.AdjustItselfOnly ||
				w.IntersectionMode == IntersectionMode.Never)
			{
				return;
			}
			#endregion

			BStory story = AECManager.GetStoryFromFoil(w.Document, foil);
			BaseObjectCollList ordered = ReportIntersections(w, foil, story, breakNewWall);

            ConnectIntersectedWallsIfDont(w, ordered);
			if(ordered == null || ordered.Count == 0)
			{
				return;
            }

            // Fixed joins are rebuilt before any free join below.
            if(w.HasFixedIntersection())
            {
                CheckNeighborsBasedOnHaveFixedIntersection(w, affectedWalls);
            }
            Poly2List wPolys = new Poly2List();
            wPolys.Add(w.TopViewEdgesIntersected);
            foreach(IBaseObject iB in ordered)
            {
                BaseWall da1 = iB as BaseWall;
                wPolys.Add(da1.TopViewEdgesIntersected);
            }

            // Any failure inside the join steps surfaces as a BaseWallIntersectionException. The
            // finally block still tidies w's outline on every exit from this try.
            try
            {
            	AddWallToList(w, affectedWalls);
            	// When ManageAvailableSpace returns false, joining stops early; only the finally
            	// cleanup of w still runs.
            	if(!ManageAvailableSpace(w, ordered, true))
            	{
            		return;
            	}

            	// AddAdditionalInformation may change ordered. If ordered then contains w, w is
            	// removed again.
            	if(addAdditional)
            	{
            		AddAdditionalInformation(w, ordered, null);
            		if(ordered.Contains(w))
            		{
            			ordered.Remove(w);
            		}
            	}

				// End points are checked first, then the middle junctions. Beginning and end
				// junctions follow only when w allows joining there.
				CheckEndPoints(w);

                CheckNeighbors1(w, IntersectionLocation.Between, affectedWalls);

				if(w.intersectAtBeginning)
            	{
            		CheckNeighbors1(w, IntersectionLocation.Beginning, affectedWalls);
            	}

				if(w.intersectAtEnd)
				{
					CheckNeighbors1(w, IntersectionLocation.End, affectedWalls);
				}

				// After all joins, lengths and locations are set from the perpendicular walls, and
				// every affected wall adjusts its length.
				SetLengthLocationDependentOfPerpendicularWalls(w, false, affectedWalls);

                foreach(IBaseObject iB in affectedWalls)
                {
                    BaseWall bw = iB as BaseWall;
                    bw.AdjustLength();
                }

                // Walls newly hit after these changes are joined too, unless the caller switched
                // this off.
                if(intersectNewHitted)
                {
                    IntersectNewHittedWalls(w, foil, affectedWalls);
                }

                // A neighbor is reset when its joined outline has fewer than four points, or when
                // its first edge is more than 10 longer than the wall. Example: a wall of length
                // 300 with a first edge of 315 exceeds 310 and is reset.
                foreach(IntersectionWall iw in w.intersectedWalls)
                {
                    BaseWall neighbor = w.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
                    if(neighbor != null)
                    {
                        if(neighbor.TopViewEdgesIntersected.PointCount < 4 ||
                            neighbor.TopViewEdgesIntersected[0].GetDistanceTo(neighbor.TopViewEdgesIntersected[1]) > neighbor.Length + 10.0)
                        {
                            neighbor.Reset();
                        }
                    }
                }

                // For walls other than DivideRoomWall, duplicate points within the tolerance are
                // removed, and needless points are dropped when four or more remain. Any wall,
                // DivideRoomWall included, whose joined outline has fewer than four points gets a
                // copy of its plain top-view outline.
                foreach(IBaseObject iB in affectedWalls)
                {
                    BaseWall affected = iB as BaseWall;
                    if(!(affected is DivideRoomWall))
                    {
                        affected.TopViewEdgesIntersected.Points.RemoveDuplicates(INTERSECT_TOLERANCE_EX);
                        if(affected.TopViewEdgesIntersected.PointCount >= 4)
                        {
                            affected.TopViewEdgesIntersected.RemoveUnnecessaryPoints();
                        }
                    }
                    if(affected.TopViewEdgesIntersected.PointCount < 4)
                    {
                        affected.TopViewEdgesIntersected.CopyValuesFrom(affected.TopViewEdges);
                    }
                }
            }
            catch
            {
                throw new BaseWallIntersectionException("Error during wall intersection");
            }
            finally
            {
           	    // Applies the same cleanup as for the affected walls to w itself, on the early
           	    // return and the exception path as well.
           	    if(!(w is DivideRoomWall))
           	    {
                	w.TopViewEdgesIntersected.Points.RemoveDuplicates(INTERSECT_TOLERANCE_EX);
					if(w.TopViewEdgesIntersected.PointCount >= 4)
					{
						w.TopViewEdgesIntersected.RemoveUnnecessaryPoints();
					}
           	    }
            	if(w.TopViewEdgesIntersected.PointCount < 4)
            	{
            		w.TopViewEdgesIntersected.CopyValuesFrom(w.TopViewEdges);
            	}
            }
		}
		

		/// <summary>
		/// This function inserts some intersection points under some conditions
		/// </summary>
		public static void AddOneWall(
			BaseWall w, 
			BFoil foil, 
			IntersectionMode intersectionMode, 
			bool breakNewWall,
			bool addAdditional,
            BaseObjectCollList affectedWalls)
		{
            // Joins newly hit walls and uses the default tolerance.
            AddOneWall(w, foil, intersectionMode, breakNewWall, addAdditional, affectedWalls, true, INTERSECT_TOLERANCE);
		}

		/// <summary>
		/// This function inserts some intersection points under some conditions
		/// </summary>
        public static void AddOneWall(
			BaseWall w, 
			BFoil foil, 
			IntersectionMode intersectionMode, 
			bool breakNewWall,
			bool addAdditional,
            BaseObjectCollList affectedWalls,
            bool intersectNewHitted)
		{
			// Uses the default tolerance, with the caller deciding whether newly hit walls are
			// joined.
			AddOneWall(w, foil, intersectionMode, breakNewWall, addAdditional, affectedWalls, intersectNewHitted, INTERSECT_TOLERANCE);
		}

        /// <summary>
        /// This function inserts some intersection points under some conditions
        /// </summary>
        public static void AddOneWall(
         BaseWall w,
         BFoil foil,
         IntersectionMode intersectionMode,
         bool breakNewWall,
         bool addAdditional,
         BaseObjectCollList affectedWalls,
         double intersectionTolerance)
        {
            // With a caller tolerance, newly hit walls are not joined.
            AddOneWall(w, foil, intersectionMode, breakNewWall, addAdditional, affectedWalls, false, intersectionTolerance);
        }

        /// <summary>
        /// Joins w with walls it hits that are not yet in affectedWalls. It does not clear w's list
        /// or clean outlines. The beginning and end junctions run before the middle ones here.
        /// AddOneWall calls it with the same affectedWalls, so walls handled there count as done.
        /// </summary>
        public static void IntersectNewHittedWalls(
			BaseWall w, 
			BFoil foil, 
            BaseObjectCollList affectedWalls)
		{
            if(w.IntersectionMode == IntersectionMode.Never)
			{
				return;
			}

			BStory story = AECManager.GetStoryFromFoil(w.Document, foil);
			BaseObjectCollList ordered = ReportIntersections(w, foil, story, false);

            ConnectIntersectedWallsIfDont(w, ordered);
			if(ordered == null || ordered.Count == 0)
			{
				return;
			}

            // Walls already in affectedWalls are dropped from ordered. If none remain, there is
            // nothing new to join.
            foreach(IBaseObject bo in affectedWalls)
            {
                BaseWall baseWall = bo as BaseWall;
                if(ordered.Contains(baseWall))
                {
                    ordered.Remove(baseWall);
                }
            }
            if(ordered.Count == 0)
            {
                return;
            } 

			if(!ManageAvailableSpace(w, ordered, true))
			{
				return;
			}
            if(w.intersectAtBeginning)
            {
                CheckNeighbors1(w, IntersectionLocation.Beginning, affectedWalls);
            }
			if(w.intersectAtEnd)
			{
                CheckNeighbors1(w, IntersectionLocation.End, affectedWalls);
			}
            CheckNeighbors1(w, IntersectionLocation.Between, affectedWalls);

			SetLengthLocationDependentOfPerpendicularWalls(w, false, affectedWalls);

            foreach(IBaseObject bo in affectedWalls)
            {
                BaseWall baseWall = bo as BaseWall;
                baseWall.AdjustLength();
            } 
		}

		#endregion

		#region Methods Exposed
		/// <summary>
		/// This function removes intersection points of related walls
		/// </summary>
		public static void RemoveOneWallEx(BaseWall w, BFoil foil, BStory story, bool fromChange,
            BaseObjectCollList affectedWalls)
		{
			// rest holds every other wall on the foil; with a null w it holds all of them.
			BaseObjectCollList rest = new BaseObjectCollList();
			foreach(IBaseObject b in foil.BaseObjectList)
			{
				BaseWall wall = b as BaseWall;
				if(wall != null)
				{
					if(w == null || wall.ObjectGuid != w.ObjectGuid)
						rest.Add(wall);
				}
			}

			if(rest.Count == 0)
				return;

			// Without fromChange, each remaining wall is simply rejoined with breakNewWall false.
			if(!fromChange)
			{
				foreach(IBaseObject b in rest)
				{
					AddOneWall((BaseWall)b, foil, IntersectionMode.Always, false,
						true, affectedWalls);
				}
			}
			else
			{
				// Both flags equal fromChange, which is true in this branch.
				bool removeSpec1 = fromChange;
				bool removeSpec2 = fromChange;

				// Each neighbor listed by w is refreshed. A neighbor that has w in its middle has
				// that junction removed, and every neighbor is recorded as affected.
				foreach(IntersectionWall iw in w.intersectedWalls)
				{
					BaseWall neighbor = foil.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
					if(fromChange)
					{
						CheckSegmentUpdated(neighbor);
					}
					if(GetIntersectionLocationW1W2(neighbor, w) == IntersectionLocation.Between)
					{
						NeighborRemoveIntersection(neighbor, w, iw.Location, false);
					}
					AddWallToList(neighbor, affectedWalls);
				}

				CheckWallIntersectionLocation(w, IntersectionLocation.Beginning, removeSpec1);
				CheckWallIntersectionLocation(w, IntersectionLocation.Between, true);
				CheckWallIntersectionLocation(w, IntersectionLocation.End, removeSpec2);


				if(fromChange)
				{
					foreach(IBaseObject b in rest)
					{
						CheckSegmentUpdated((BaseWall)b);
					}
				}

				// Every other wall is then rejoined with breakNewWall set.
				foreach(IBaseObject b in rest)
				{
					AddOneWall((BaseWall)b, foil, IntersectionMode.Always, true,
						true, affectedWalls);
				}
			}

			// w is never reported as affected by its own removal.
			if(affectedWalls.Contains(w))
			{
				affectedWalls.Remove(w);
			}
		}

		/// <summary>
		/// This function checks all walls
		/// </summary>
        public static void UpdateOneWall(BaseWall w, BFoil foil, BStory story,
            bool transformed,
            BaseObjectCollList affectedWalls)
		{
            // w is reset unless it has a fixed join.
            if(!w.HasFixedIntersection())
            {
                w.Reset();
            }

            foreach(IntersectionWall iw in w.intersectedWalls)
            {
                BaseWall wall = foil.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
                if(wall != null)
                {
                    // A listed neighbor is reset only when HasFixedIntersection(w) is false for
                    // it.
                    if(!wall.HasFixedIntersection(w))
                    {
                        wall.Reset();
                    }
                }
            }
			
            BaseObjectCollList rest = new BaseObjectCollList();
			foreach(IBaseObject b in foil.BaseObjectList)
			{
				BaseWall wall = b as BaseWall;
				if(wall != null)
				{
                    if(!wall.HasFixedIntersection())
                    {
                        wall.Reset();
                    }
                    rest.Add(wall);
				}
			}

			// Every wall on the foil (but one with a fixed join) is reset above and rejoined in the
			// order of the foil, as the walls were joined when drawn, and the list includes the
			// updated wall itself.
			foreach(IBaseObject b in rest)
			{
               // transformed is passed on as the flag for joining newly hit walls.
               AddOneWall((BaseWall)b, foil, IntersectionMode.Always, true,
                    true, affectedWalls, transformed);
			}
		}

        /// <summary>
        /// Without fixed joins in use, this is plain UpdateOneWall. Otherwise fixed joins are
        /// rebuilt, free neighbors are updated, and locations are recomputed for w's list and one
        /// level further for each neighbor's list. Neighbors are then rejoined and the full
        /// UpdateOneWall runs anyway. It returns true on every path.
        /// </summary>
        public static bool UpdateOneWallEx(BaseWall w, BFoil foil, BStory story, bool useFixedIntersection,
            BaseObjectCollList affectedWalls)
        {
            if(!useFixedIntersection || !w.HasFixedIntersection())
            {
                UpdateOneWall(w, foil, story, false, affectedWalls);
                return true;
            }

            CheckNeighborsBasedOnHaveFixedIntersection(w, affectedWalls);

            foreach(IntersectionWall iw in w.intersectedWalls)
            {
                BaseWall wall = foil.Document.FindBaseObjectByGuid(iw.WallGuid) as BaseWall;
                if(wall != null)
                {
                    if(!WallHasFixedIntersection(w, wall))
                    {
                        IntersectionLocation loc = GetIntersectionLocationW1W2(wall, w);
                        // Only neighbors without a fixed join to w have their junction updated.
                        UpdateIntersectionOfApproachedWall(wall, loc, true);
                    }
                }
            }

            IntersectionLocation loc1 = IntersectionLocation.None;
            IntersectionLocation loc2 = IntersectionLocation.None;

            // Copies are iterated because each entry is removed and re-added inside the loop.
            foreach(IntersectionWall iwfp in new ArrayList(w.intersectedWalls))
            {
                BaseWall wall = foil.Document.FindBaseObjectByGuid(iwfp.WallGuid) as BaseWall;
                if(wall != null)
                {
                    w.RemoveFromIntersectedWalls(wall);
                    // The location is looked up with the flag true, then false. The stored
                    // location is kept when both give None.
                    loc1 = GetIntersectionLocationW1W2(w, wall, true);
                    if(loc1 == IntersectionLocation.None)
                    {
                        loc1 = GetIntersectionLocationW1W2(w, wall, false);
                    }
                    if(loc1 == IntersectionLocation.None)
                    {
                        loc1 = iwfp.Location;
                    }
                    w.AddToIntersectedWalls(wall, loc1);
                    foreach(IntersectionWall iws in new ArrayList(wall.intersectedWalls))
                    {
                        BaseWall wall2 = foil.Document.FindBaseObjectByGuid(iws.WallGuid) as BaseWall;
                        if(wall2 != null)
                        {
                            wall.RemoveFromIntersectedWalls(wall2);
                            loc2 = GetIntersectionLocationW1W2(wall, wall2, true);
                            if(loc2 == IntersectionLocation.None)
                            {
                                loc2 = GetIntersectionLocationW1W2(wall, wall2, false);
                            }
                            if(loc2 == IntersectionLocation.None)
                            {
                                loc2 = iws.Location;
                            }
                            wall.AddToIntersectedWalls(wall2, loc2);
                        }
                    }
                }
            }

            // Here the middle junctions are joined first. Beginning and end run regardless of w's
            // own end flags.
            CheckNeighbors1(w, IntersectionLocation.Between, affectedWalls);
            CheckNeighbors1(w, IntersectionLocation.Beginning, affectedWalls);
            CheckNeighbors1(w, IntersectionLocation.End, affectedWalls);
            SetLengthLocationDependentOfPerpendicularWalls(w, false, affectedWalls);

            foreach(IBaseObject bo in affectedWalls)
            {
                BaseWall baseWall = bo as BaseWall;
                baseWall.AdjustLength();
            }
            // The full update still runs at the end; it resets only walls without fixed joins.
            UpdateOneWall(w, foil, story, false, affectedWalls);
            return true;
        }

        /// <summary>
        /// Drops every fixed join that is not mutual or that points back at the wall itself,
        /// logging a warning for each. Example: if wall A's beginning is fixed to B, but B's
        /// beginning and end are fixed to other walls, A's beginning join is disconnected. B is
        /// checked on its own turn.
        /// </summary>
        public static void ValidateFixedIntersections(Document document)
        {
            if(document == null)
            {
                return;
            }
            // Only BFoilAEC items directly in the document group are checked.
            foreach(IBaseObject bo1 in document.DocumentGroup.BaseObjectList)
            {
                BFoilAEC foilAEC = bo1 as BFoilAEC;
                if(foilAEC != null)
                {
                    foreach(IBaseObject bo2 in foilAEC.BaseObjectList)
                    {
                        BaseWall baseWall = bo2 as BaseWall;
                        if(baseWall != null)
                        {
                            if(baseWall.HasFixedIntersection(true))
                            {
                                if((baseWall.FixedIntersectedWallBeginning.FixedIntersectedWallBeginning != baseWall &&
                                    baseWall.FixedIntersectedWallBeginning.FixedIntersectedWallEnd != baseWall) ||
                                    baseWall.FixedIntersectedWallBeginning == baseWall)
                                {
                                    baseWall.DisconnectFixedIntersection(IntersectionLocation.Beginning);
                                    Logging.Log(null, "Removed invalid fixed wall intersection.", LoggingType.Warning);
                                }
                            }
                            if(baseWall.HasFixedIntersection(false))
                            {
                                if((baseWall.FixedIntersectedWallEnd.FixedIntersectedWallBeginning != baseWall &&
                                    baseWall.FixedIntersectedWallEnd.FixedIntersectedWallEnd != baseWall) ||
                                    baseWall.FixedIntersectedWallEnd == baseWall)
                                {
                                    baseWall.DisconnectFixedIntersection(IntersectionLocation.End);
                                    Logging.Log(null, "Removed invalid fixed wall intersection.", LoggingType.Warning);
                                }
                            }
                        }
                    }
                }
            }
        }

		#endregion
	}
}
