/*
 * Rejoins walls, strip foundations and bearers after they are edited, moved or removed. Each
 * rejoin routine resets the element's geometry where needed and runs WallIntersector and
 * WallLayoutIntersector, which gather every element they touch into an "affected" list. That list
 * then drives segment-data refreshes, room and ceiling updates and, when the static clippingOn
 * flag is set, clipping against ceilings, roofs, floors or other foundations; some paths end with
 * a terrain rebuild. The clip loops take each element out of the view manager before changing its
 * solids and put it back in a finally block, and they log exceptions so that one bad element does
 * not stop the rest. The shorter overloads forward to the full versions with fixed values for the
 * trailing flags.
 */
using System;
using System.Collections;

using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Resources;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.UndoRedo;

using Torvolio.PrilaZo;

using Torvolio.CyVisu.Public;

using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

namespace Torvolio.CaltaRa
{
	public sealed partial class AECManager
	{
		/// <summary>
		/// Takes one of two paths. With adjustItselfOnly, or a wall whose own mode is
		/// AdjustItselfOnly, only this wall's rooms and clipping are refreshed and neighbours keep
		/// their joints. Otherwise the wall is joined again on its story, and rooms, layouts,
		/// ceilings, clipping and terrain follow in that order. Null and interim walls are ignored.
		/// </summary>
		private static void RejoinWall(UpdateIntersectionArgs args, BaseWall wall, bool updateNeighbours, bool adjustItselfOnly, bool rebuildRooms)
		{
			if (wall == null || wall.IsInterim) return;
			BEnvironment environment = args.Environment;
			if (adjustItselfOnly || wall.IntersectionMode == IntersectionMode.AdjustItselfOnly)
			{
				// Bearers skip the room update here, just as they skip room floors and the ceiling
				// update in the full path below.
				if (!(wall is BaseBearer)) UpdateRooms(wall);
				if (clippingOn)
				{
					BaseObjectCollList walls = new BaseObjectCollList();
					walls.Add(wall as IBaseObject);
					// Ceilings come only from the wall's parent story, but roofs are collected
					// from the whole document.
					BaseObjectCollList ceilings = PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, wall.ParentStory, true);
					BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
					ClipWalls(args, walls, ceilings, roofs, true);
					// Floors are picked for the clipped wall list, and their ceiling intersection
					// is then recomputed against that new wall geometry.
					BaseObjectCollList floors = GetAndUpdateClipFloors(environment, ObjectSearchScope.GivenObject, wall.ParentStory, ClipObjectType.Wall, walls);
					UpdateCeilingIntersection(args, floors, null, null, null, null, false, true);
				}
			}
			else
			{
				BFoil foil = wall.Foil;
				// A wall without a foil is joined on the current foil of the current story.
				if (foil == null) foil = environment.CurrentBuilding.CurrentStory.CurrentFoil;
				BStory story = GetStoryFromFoil(wall.Document, foil);
				// Without a story or props the method returns before anything is deleted, joined
				// or rebuilt.
				if (story == null || wall.Props == null) return;
				BaseObjectCollList affected = new BaseObjectCollList();
				ArrayList wallSides = null;
				// The side list returned by DeleteWall is kept to restore clip segments and to
				// rebuild rooms afterwards.
				if (rebuildRooms) wallSides = story.DeleteWall(wall);
				// The wall and its neighbours go back to their plain geometry and every wall of the foil
				// is joined again, so a neighbour's end in the wall (a T-joint) is cut anew.
				WallIntersector.UpdateOneWall(wall, foil, story, updateNeighbours, affected);
				RestoreClipSideSegments(wallSides, affected);
				if (rebuildRooms)
				{
					// If DeleteWall was not called or returned null, the wall's sides at indexes 0
					// and 2 are used to build rooms.
					if (wallSides == null)
					{
						wallSides = new ArrayList();
						wallSides.Add((WallSide)wall.WallSides[0]);
						wallSides.Add((WallSide)wall.WallSides[2]);
					}
					story.BuildRoomsFromWallSides(wall, wallSides, true, false);
					// After rooms are built from this wall, the affected walls that pass brj() get
					// any missing rooms built as well.
					BaseWallList roomWalls = new BaseWallList(affected.Count);
					foreach (IBaseObject item in affected)
					{
						BaseWall other = item as BaseWall;
						if (other != null && other.brj()) roomWalls.Add(other);
					}
					story.BuildMissingRooms(roomWalls);
				}
				// The wall is registered with the layout intersector first, and then every layout
				// on the foil is intersected, which adds more touched walls to affected.
				WallLayoutIntersector.AddOneWall(wall, foil, false, false, false, affected);
				WallLayoutIntersector.IntersectAll(foil, affected);
				// Makes sure the wall itself is refreshed and clipped even when neither
				// intersector reported it.
				if (!affected.Contains(wall)) affected.Add(wall);
				if (!(wall is BaseBearer)) {
					UpdateRoomFloors(environment, affected);
					story.UpdateCeiling(true);
				}
				// Every item is cast to BaseWall, so affected must hold only walls at this point.
				foreach (IBaseObject item in affected) ((BaseWall)item).UpdateInnerSegmentData();
				if (clippingOn)
				{
					BaseObjectCollList ceilings = PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, story, true);
					BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
					// CollectWallsToClip adds to affected the story walls that the ceilings or
					// roofs reach, so those walls are clipped in the same pass.
					CollectWallsToClip(environment, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, ceilings, affected);
					CollectWallsToClip(environment, ObjectSearchScope.GivenObject, story, ClipObjectType.Roof, roofs, affected);
					ClipWalls(args, affected, ceilings, roofs, true);
					BaseObjectCollList floors = environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFloor));
					UpdateCeilingIntersection(args, floors, null, null, null, null, false, true);
				}
				if (environment.Terrain.TerrainObject != null)
				{
					// Terrain is rebuilt only when the story crosses the terrain top. For example,
					// level 0, height 2.8 and terrain top 1.0 give 0 < 1.0 and 2.8 >= 1.0, so it
					// rebuilds; a story at level 3.0 does not.
					double storyTop = story.Level + story.Height;
					if (story.Level < environment.Terrain.TopLevel && storyTop >= environment.Terrain.TopLevel) environment.Terrain.TerrainObject.Rebuild(false);
				}
			}
		}
		/// <summary>
		/// Rebuilds rooms by default.
		/// </summary>
		private static void RejoinWall(UpdateIntersectionArgs args, BaseWall wall, bool updateNeighbours, bool adjustItselfOnly) {RejoinWall(args, wall, updateNeighbours, adjustItselfOnly, true);}
		/// <summary>
		/// For each removed side whose owner appears in affected, copies the segments of that
		/// owner's first side (of four) with a near-equal direction into the side. The owner is
		/// cast to BaseStripFoundation, so a matched owner must be a strip foundation.
		/// </summary>
		private static void ReassignWallSideSegments(ArrayList wallSides, BaseObjectCollList affected)
		{
			if (wallSides == null || affected == null) return;
			foreach (WallSide side in wallSides)
			{
				int index = affected.IndexOf(side.Owner);
				if (index >= 0)
				{
					BaseStripFoundation foundation = (BaseStripFoundation)affected[index];
					for (int i = 0; i < 4; i++) if (foundation.WallSides[i].Direction.NearEqual(side.Direction))
					{
						// The segments are copied into a new list before the side's own list is
						// cleared, so the two sides do not share one list.
						WallSegmentList segments = new WallSegmentList(foundation.WallSides[i].Segments);
						side.Segments.Clear();
						side.Segments.AddRange(segments);
						break;
					}
				}
			}
		}
		/// <summary>
		/// Adds to result the strip foundations within scope that the given roofs or ceilings may
		/// cut. Other clip types and a null clipObjects list add nothing. AddUnique keeps result
		/// free of duplicates.
		/// </summary>
		private static void CollectStripFoundationsToClip(BEnvironment environment, ObjectSearchScope scope, BaseObject owner, ClipObjectType clipType, BaseObjectCollList clipObjects, BaseObjectCollList result)
		{
			if (clipObjects == null) return;
			BaseObjectCollList foundations = environment.GetObjects(scope, owner, typeof(BaseStripFoundation), true);
			if (foundations.Count == 0) return;
			switch (clipType)
			{
				case ClipObjectType.Roof:
					foreach (IBaseObject item in foundations)
					{
						BaseStripFoundation foundation = (BaseStripFoundation)item;
						if (foundation != null && foundation.HullSolid != null && !foundation.HullSolid.IsEmpty)
						{
							try
							{
								// A foundation that was already clipped is added without testing,
								// so it is clipped again against the new state.
								if (foundation.isClipped) AddUnique(result, foundation);
								else
								{
									foreach (IBaseObject roofItem in clipObjects)
									{
										BaseRoof roof = (BaseRoof)roofItem;
										// A roof counts only if the foundation's top reaches the
										// roof's lowest point. With a roof level of 5.0 and
										// Roof.Min.z of -0.5, the bound is 4.5, so a foundation
										// whose UpperLevel is 4.0 is skipped.
										if (foundation.UpperLevel >= roof.GetLevelZ() + roof.Roof.Min.z)
										{
											// Dormer foundations are added as soon as any roof
											// reaches them, without a solid test.
											if (foundation.IsDormerWall)
											{
												AddUnique(result, foundation);
											}
											else
											{
												Solid roofSolid = PrivGetRoofSolidFromActiveFoil(environment, roof, eRoofSolidTyp.AboveConstructionLayer, true, false, false);
												if (roofSolid != null)
												{
													IBounds foundationBounds = foundation.HullSolid.GetBounds();
													IBounds roofBounds = roofSolid.GetBounds();
													// Only bounding boxes are compared, so a foundation
													// can be added even when the roof solid does not
													// actually cut it; the temporary roof solid is
													// disposed after the test.
													if (foundationBounds.IntersectsBounds(roofBounds)) AddUnique(result, foundation);
													roofSolid.Dispose();
												}
											}
										}
									}
								}
							}
							catch
							{
								// If the test throws, the foundation is added so that it is
								// clipped rather than skipped.
								AddUnique(result, foundation);
							}
						}
					}
					break;
				case ClipObjectType.Ceiling:
					foreach (IBaseObject item in foundations)
					{
						BaseStripFoundation foundation = (BaseStripFoundation)item;
						foreach (IBaseObject ceilingItem in clipObjects)
						{
							BaseCeiling ceiling = (BaseCeiling)ceilingItem;
							// A ceiling counts only if it lies on the foundation's own story and
							// its contour holds at least one point of the foundation's intersected
							// top-view edges.
							if (GetStoryFromFoil(ceiling.Document, ceiling.Foil) == foundation.ParentStory && ceiling.Contour.IsAnyPointInside(foundation.TopViewEdgesIntersected)) AddUnique(result, foundation);
						}
					}
					break;
			}
		}
		/// <summary>
		/// Rebuilds if asked, cuts out openings of walls on the adjacent story, clips against each
		/// ceiling's solids, and marks the foundation as clipped when its volume changed. The roofs
		/// list is not read here.
		/// </summary>
		private static void ClipStripFoundations(UpdateIntersectionArgs args, BaseObjectCollList foundations, BaseObjectCollList ceilings, BaseObjectCollList roofs, bool rebuild)
		{
			if (foundations == null || foundations.Count == 0) return;
			args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strStripFoundationPlural, foundations.Count);
			BEnvironment environment = args.Environment;
			foreach (IBaseObject item in foundations)
			{
				BaseStripFoundation foundation = (BaseStripFoundation)item;
				args.ProgressNextElement();
				environment.Document.ViewManRemove(foundation, false);
				try
				{
					if (rebuild) foundation.Rebuild(false, false);
					// The volume before clipping is the reference used to detect whether any cut
					// took effect.
					double volumeBefore = foundation.GetVolume(null);
					BaseOpeningList openings = new BaseOpeningList();
					bool hasOpenings = false;
					BaseWallList adjacentWalls = foundation.GetWallsFromAdjacentStory(foundation.ParentStory, null, false, true);
					if (adjacentWalls != null && adjacentWalls.Count > 0)
					{
						foreach (BaseWall adjacentWall in adjacentWalls)
						{
							BaseWall adjacent = adjacentWall;
							foreach (BaseOpening opening in adjacent.Openings)
							{
								// An opening is cut only if it overlaps the story of its own
								// wall's foil and also hits this foundation.
								if (OpeningOverlapsStory(opening, adjacent.Foil) && OpeningHitsWall(opening, foundation))
								{
									openings.Add(opening);
									hasOpenings = true;
								}
							}
						}
						if (hasOpenings)
						{
							foreach (BaseOpening opening in openings) foundation.CutOutOpening(opening);
						}
					}
					if (ceilings != null)
					{
						foreach (IBaseObject ceilingItem in ceilings)
						{
							BaseCeiling ceiling = (BaseCeiling)ceilingItem;
							// Dormer foundations are never clipped against ceilings; the break
							// leaves the ceiling loop at its first item.
							if (foundation.IsDormerWall) break;
							foundation.ClipAgainstCeiling(ceiling.Solids);
						}
					}
					// The values are compared exactly, so any volume change sets isClipped.
					// Nothing here clears the flag.
					if (!foundation.isClipped && foundation.GetVolume(null) != volumeBefore) foundation.isClipped = true;
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex);
				}
				finally
				{
					environment.Document.ViewManInsert(foundation, false);
				}
			}
		}
		/// <summary>
		/// Resets the foundation (unless it is a dormer), joins it with IntersectionMode.Always,
		/// and then rebuilds every affected foundation. The ceiling update and clipping against the
		/// story's point foundations are optional.
		/// </summary>
		private static void RejoinStripFoundation(UpdateIntersectionArgs args, BaseStripFoundation foundation, bool updateNeighbours, bool adjustItselfOnly, bool updateCeiling)
		{
			if (foundation == null || foundation.IsInterim) return;
			BEnvironment environment = args.Environment;
			BStory story = foundation.ParentStory;
			if (!foundation.IsDormerWall) foundation.Reset();
			BaseObjectCollList affected = new BaseObjectCollList();
			WallIntersector.AddOneWall(foundation, foundation.Foil, IntersectionMode.Always, updateNeighbours, true, affected, false);
			WallLayoutIntersector.IntersectAll(foundation.Foil, affected);
			// When the intersectors touched nothing, the foundation itself is still refreshed and
			// rebuilt.
			if (affected.Count == 0) affected.Add((BaseWall)foundation);
			foreach (IBaseObject item in affected)
			{
				// Each affected item is cast to BaseStripFoundation, so the join must report only
				// strip foundations.
				BaseStripFoundation other = (BaseStripFoundation)item;
				other.UpdateInnerSegmentData();
				other.Rebuild(false, false);
			}
			if (updateCeiling && story != null) story.UpdateCeiling();
			if (clippingOn)
			{
				// Here the clip targets are the story's point foundations, passed to the
				// four-argument overload, which clips against their solids.
				BaseObjectCollList pointFoundations = environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFoundation));
				ClipStripFoundations(args, affected, pointFoundations, false);
				environment.Document.UpdateAllViews(ViewUpdateReason.GeometryChanged, null);
				environment.Document.ViewManInsert(foundation, false);
			}
		}
		/// <summary>
		/// Always passes true for adjustItselfOnly and updateCeiling.
		/// </summary>
		private static void RejoinStripFoundation(UpdateIntersectionArgs args, BaseStripFoundation foundation, bool updateNeighbours) { RejoinStripFoundation(args, foundation, updateNeighbours, true, true); }
		/// <summary>
		/// Removes the foundation's joints from its story and reattaches the segments of the
		/// neighbours it leaves behind. It then refreshes the ceiling, re-clips when clipping is
		/// on, and rebuilds any terrain. Dormer, interim and AdjustItselfOnly foundations are left
		/// alone.
		/// </summary>
		private static void RemoveStripFoundationJoins(UpdateIntersectionArgs args, BaseStripFoundation foundation, BFoil foil, bool updateNeighbours)
		{
			if (foundation == null || foundation.IsDormerWall || foundation.IsInterim || foundation.IntersectionMode == IntersectionMode.AdjustItselfOnly) return;
			if (foil == null) return;
			BEnvironment environment = args.Environment;
			BStory story = GetStoryFromFoil(foundation.Document, foil);
			if (story == null) return;
			bool isModify = false;
			// DeleteWall's second argument is false while the current undo entry is a Modify and
			// true otherwise.
			if (foundation.Document.DocUndoManager.CurrentEntry != null && foundation.Document.DocUndoManager.CurrentEntry.TheType == UndoManager.UndoType.Modify) isModify = true;
			ArrayList wallSides = story.DeleteWall(foundation, !isModify);
			BaseObjectCollList affected = new BaseObjectCollList();
			WallIntersector.RemoveOneWallEx(foundation, story.CurrentFoil, story, true, affected);
			// The removed sides take their segments from the matching foundations in affected,
			// which were just recomputed without this foundation.
			ReassignWallSideSegments(wallSides, affected);
			WallLayoutIntersector.RemoveOneWall(foundation, foil, false, false, affected);
			story.UpdateCeiling();
			foreach (IBaseObject item in affected)
			{
				BaseStripFoundation other = item as BaseStripFoundation;
				if (other != null) other.UpdateInnerSegmentData();
			}
			if (clippingOn)
			{
				BaseObjectCollList ceilings = PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, story, true);
				BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
				CollectWallsToClip(environment, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, ceilings, affected);
				CollectWallsToClip(environment, ObjectSearchScope.GivenObject, story, ClipObjectType.Roof, roofs, affected);
				ClipWalls(args, affected, ceilings, roofs, true);
				BaseObjectCollList floors = environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFloor));
				UpdateCeilingIntersection(args, floors, null, null, null, roofs, true, true);
			}
			// Unlike RejoinWall, this rebuilds terrain whenever a terrain object exists, whatever
			// the story's level.
			if (environment.Terrain.TerrainObject != null) environment.Terrain.TerrainObject.Rebuild(false);
		}
		private static void RemoveStripFoundationJoins(UpdateIntersectionArgs args, BaseStripFoundation foundation, BFoil foil) { RemoveStripFoundationJoins(args, foundation, foil, true); }
		/// <summary>
		/// Rejoins a strip foundation at its new position, either only clipping it or detaching and
		/// re-adding its joints. Both paths end by clipping it against every other strip foundation
		/// in the document and inserting it into the views.
		/// </summary>
		private static void RejoinMovedStripFoundation(UpdateIntersectionArgs args, BaseStripFoundation foundation, bool updateNeighbours, bool adjustItselfOnly, bool deleteFromStory)
		{
			if (foundation == null || foundation.IsInterim) return;
			BEnvironment environment = args.Environment;
			BaseObjectCollList foundations = new BaseObjectCollList();
			foundations.Add(foundation as IBaseObject);
			// The foundation is removed from this list so that it is not clipped against its own
			// solids.
			BaseObjectCollList otherFoundations = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseStripFoundation), true);
			otherFoundations.Remove(foundation);
			if (adjustItselfOnly || foundation.IntersectionMode == IntersectionMode.AdjustItselfOnly)
			{
				if (clippingOn)
				{
					BaseObjectCollList ceilings = PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, foundation.ParentStory, true);
					BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
					ClipStripFoundations(args, foundations, ceilings, roofs, true);
					BaseObjectCollList floors = GetAndUpdateClipFloors(environment, ObjectSearchScope.GivenObject, foundation.ParentStory, ClipObjectType.Wall, foundations);
					UpdateCeilingIntersection(args, floors, null, null, null, null, false, true);
				}
			}
			else
			{
				BFoil foil = foundation.Foil;
				if (foil == null) foil = environment.CurrentBuilding.CurrentStory.CurrentFoil;
				BStory story = GetStoryFromFoil(foundation.Document, foil);
				if (story == null || foundation.Props == null) return;
				BaseObjectCollList affected = new BaseObjectCollList();
				ArrayList wallSides = null;
				if (deleteFromStory) wallSides = story.DeleteWall(foundation);
				foundation.Reset();
				// Removing and then adding the foundation drops the joints at its old place before
				// new ones are formed, and the add uses IntersectionMode.Always.
				WallIntersector.RemoveOneWallEx(foundation, foil, story, updateNeighbours, affected);
				WallIntersector.AddOneWall(foundation, foil, IntersectionMode.Always, false, true, affected, true);
				ReassignWallSideSegments(wallSides, affected);
				WallLayoutIntersector.IntersectAll(foil, affected);
				if (!affected.Contains(foundation)) affected.Add(foundation);
				// The null-conditional call skips affected items that are not strip foundations.
				for (int i = 0; i < affected.Count; i++) (affected[i] as BaseStripFoundation)?.UpdateInnerSegmentData();
				if (environment.Terrain.TerrainObject != null) environment.Terrain.TerrainObject.Rebuild(false);
			}
			// Runs on both paths and does not depend on clippingOn.
			ClipStripFoundations(args, foundations, otherFoundations, true);
			foundation.Document.ViewManInsert(foundation, true);
		}
		private static void RejoinMovedStripFoundation(UpdateIntersectionArgs args, BaseStripFoundation foundation, bool updateNeighbours, bool adjustItselfOnly) {RejoinMovedStripFoundation(args, foundation, updateNeighbours, adjustItselfOnly, true);}
		/// <summary>
		/// Filters the bearers within scope to those whose Props.WallType equals the given type; an
		/// empty list comes back when none match.
		/// </summary>
		private static BaseObjectCollList GetBearersOfType(BEnvironment environment, ObjectSearchScope scope, BaseObject owner, WallType wallType)
		{
			BaseObjectCollList result = new BaseObjectCollList();
			foreach (IBaseObject item in environment.GetObjects(scope, owner, typeof(BaseBearer)))
			{
				BaseBearer bearer = (BaseBearer)item;
				if (bearer.Props.WallType == wallType) result.Add(bearer);
			}
			return result;
		}
		/// <summary>
		/// Builds each roof's solid once, shares the set across all bearers, and disposes it with
		/// ClearAndDispose at the end. Without roofs nothing happens, not even the optional
		/// rebuild.
		/// </summary>
		private static void ClipBearersAgainstRoofs(UpdateIntersectionArgs args, BaseObjectCollList bearers, BaseObjectCollList roofs, bool rebuild)
		{
			if (bearers == null || bearers.Count == 0) return;
			args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strBearers, bearers.Count);
			SolidCollList roofSolids = null;
			if (roofs != null && roofs.Count > 0)
			{
				roofSolids = new SolidCollList(roofs.Count);
				foreach (IBaseObject item in roofs)
				{
					BaseRoof roof = (BaseRoof)item;
					roofSolids.Add(PrivGetRoofSolidFromActiveFoil(args.Environment, roof, eRoofSolidTyp.AboveConstructionLayer, true, false, false));
				}
			}
			if (roofSolids != null)
			{
				foreach (IBaseObject item in bearers)
				{
					BaseBearer bearer = (BaseBearer)item;
					args.ProgressNextElement();
					args.Document.ViewManRemove(bearer, false);
					try
					{
						if (rebuild) bearer.ConstructSolidGeometry();
						bearer.ClipAgainstSolids(roofSolids);
					}
					catch (Exception ex)
					{
						Logging.Log(null, ex);
					}
					finally
					{
						args.Document.ViewManInsert(bearer, false);
					}
				}
				roofSolids.ClearAndDispose();
			}
		}
		/// <summary>
		/// Joins the bearer with IntersectionMode.Always and then clips it. Upstand beams also
		/// update the ceiling intersection of the story's floors. Affected neighbours are rebuilt
		/// afterwards. Nothing is done while clippingOn is off.
		/// </summary>
		private static void AddBearerIntersections(UpdateIntersectionArgs args, BaseBearer bearer)
		{
			if (bearer == null) return;
			if (!clippingOn) return;
			BStory story = GetStoryFromFoil(bearer.Document, bearer.Foil);
			BaseObjectCollList affected = new BaseObjectCollList();
			WallIntersector.AddOneWall(bearer, bearer.Foil, IntersectionMode.Always, true, false, affected);
			BaseObjectCollList bearers = new BaseObjectCollList();
			bearers.Add(bearer);
			if (bearer.Props.WallType == WallType.UpstandBeam)
			{
				BaseObjectCollList floors = args.Environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFloor));
				UpdateCeilingIntersection(args, floors, bearers, null, null, null, false, true);
			}
			BaseObjectCollList roofs = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
			ClipBearersAgainstRoofs(args, bearers, roofs, false);
			// Each affected item is cast to BaseBearer and rebuilt outside the view manager.
			foreach (IBaseObject item in affected)
			{
				BaseBearer other = (BaseBearer)item;
				args.Document.ViewManRemove(other, false);
				other.Rebuild(false, false);
				args.Document.ViewManInsert(other, false);
			}
		}
		/// <summary>
		/// Recomputes the ceiling intersection of the story's floors against the story's bearers
		/// (without this one), the story's supports, and all chimneys and roofs, so that its cut
		/// disappears.
		/// </summary>
		private static void RemoveBearerIntersections(UpdateIntersectionArgs args, BaseBearer bearer, BFoil foil)
		{
			// Nothing happens when clippingOn is not set.
			if (bearer == null) return;
			if (!clippingOn) return;
			if (foil == null) return;
			BStory story = GetStoryFromFoil(bearer.Document, foil);
			if (story == null) return;
			BEnvironment environment = args.Environment;
			BaseObjectCollList bearers = environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseBearer));
			bearers.Remove(bearer);
			BaseObjectCollList chimneys = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseChimney));
			BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
			BaseObjectCollList supports = environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseSupport));
			BaseObjectCollList floors = environment.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFloor));
			UpdateCeilingIntersection(args, floors, bearers, chimneys, supports, roofs, true, true);
		}
		/// <summary>
		/// The bearer is first reset and rebuilt, its old intersections are removed, and new ones
		/// are added. It stays out of the view manager for the whole sequence.
		/// </summary>
		private static void UpdateBearerIntersections(UpdateIntersectionArgs args, BaseBearer bearer)
		{
			if (bearer == null) return;
			if (!clippingOn) return;
			args.Document.ViewManRemove(bearer, false);
			bearer.Reset();
			bearer.Rebuild(false, false);
			RemoveBearerIntersections(args, bearer, bearer.Foil);
			AddBearerIntersections(args, bearer);
			args.Document.ViewManInsert(bearer, false);
		}
		/// <summary>
		/// Merges the solids of every strip foundation and point foundation in clipObjects into one
		/// list; other object types add nothing. When there are no clip objects nothing is clipped,
		/// and rebuild is not read.
		/// </summary>
		private static void ClipStripFoundations(UpdateIntersectionArgs args, BaseObjectCollList foundations, BaseObjectCollList clipObjects, bool rebuild)
		{
			if (foundations == null || foundations.Count == 0) return;
			args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strStripFoundationPlural, foundations.Count);
			SolidCollList clipSolids = null;
			if (clipObjects != null && clipObjects.Count > 0)
			{
				clipSolids = new SolidCollList(clipObjects.Count);
				foreach (IBaseObject item in clipObjects)
				{
					if (item is BaseStripFoundation) clipSolids.AddRange(((BaseStripFoundation)item).Solids);
					else if (item is BaseFoundation) clipSolids.AddRange(((BaseFoundation)item).Solids);
				}
			}
			if (clipSolids != null)
			{
				foreach (IBaseObject item in foundations)
				{
					BaseStripFoundation foundation = (BaseStripFoundation)item;
					args.ProgressNextElement();
					args.Document.ViewManRemove(foundation, false);
					try
					{
						foundation.ClipAgainstSolids(clipSolids);
					}
					catch (Exception ex)
					{
						Logging.Log(null, ex);
					}
					finally
					{
						args.Document.ViewManInsert(foundation, false);
					}
				}
			}
		}
		/// <summary>
		/// Clips a point foundation against the other point foundations and then against all strip
		/// foundations. Afterwards the terrain object, if any, is rebuilt.
		/// </summary>
		private static void ClipPointFoundation(UpdateIntersectionArgs args, BaseFoundation foundation)
		{
			if (foundation == null) return;
			if (!clippingOn) return;
			BaseObjectCollList foundations = new BaseObjectCollList();
			foundations.Add(foundation as IBaseObject);
			BaseObjectCollList otherFoundations = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseFoundation), true);
			otherFoundations.Remove(foundation);
			PrivUpdateRoofRigidObjectIntersections(args, foundations, otherFoundations, false);
			BaseObjectCollList stripFoundations = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseStripFoundation), true);
			PrivUpdateRoofRigidObjectIntersections(args, foundations, stripFoundations, false);
			// The environment for the terrain rebuild is looked up from the foundation's document,
			// and the method stops if it or its terrain is null.
			BEnvironment environment = GetEnvironment(foundation.Document);
			if (environment == null) return;
			var terrain = environment.Terrain;
			if (terrain == null) return;
			terrain.TerrainObject?.Rebuild(false);
		}
	}
}
