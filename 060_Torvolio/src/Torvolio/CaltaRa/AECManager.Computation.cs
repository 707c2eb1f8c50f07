/*
 * Recomputes how ceilings, floors, stairs and supports are cut by the elements around them, and
 * how those neighbours are cut in turn, after one of them changes. The update methods first check
 * the static clippingOn flag. They then gather candidate elements with collector methods that test
 * story membership, contours, heights or bounds, and pass those lists to clipping methods such as
 * UpdateCeilingIntersection and UpdateSupportIntersection. The clipping methods take each element
 * out of the document's view manager, clip it inside a try block, log any exception and reinsert
 * the element in finally. Roof and chimney solids built for clipping are disposed after use, while
 * wall, support and ceiling solids are used as they are and left alone.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Resources;

namespace Torvolio.CaltaRa
{
    public sealed partial class AECManager
    {
        /// <summary>
        /// procedure to update the intersections of a ceiling with its surrounding elements (reaction to contour changes)
        /// </summary>
        /// <param name="args"></param>
        /// <param name="ceiling"></param>
        /// <param name="createRoom"></param>
        private static void UpdateIntersectionOfCeiling(UpdateIntersectionArgs args, BaseCeiling ceiling, bool createRoom)
        {
            if (ceiling == null)
                return;

            // only active if progress flag is on...
            if (!clippingOn)
                return;

            BEnvironment env = args.Environment;
            // The story comes from the ceiling's foil and limits the wall, support, room and
            // bearer searches to that story; openings, roof objects and chimneys are searched
            // across the whole document.
            BStory story = GetStoryFromFoil(ceiling.Document, ceiling.Foil);

            // The ceiling is wrapped in a one-element list because the story-scoped collectors and
            // clipping methods take lists of components.
            BaseObjectCollList cmpList1 = new BaseObjectCollList();
            cmpList1.Add(ceiling);

            // Each collector fills its own list so each group can go to a different parameter
            // later: openings, roof objects and chimneys become the elements the ceiling itself is
            // clipped against.
            BaseObjectCollList clippingElements1 = new BaseObjectCollList();
            GetAndUpdateClipObjects(env, ObjectSearchScope.Document, null, ClipObjectType.Ceiling, ceiling, clippingElements1);
            BaseObjectCollList clippingElements2 = new BaseObjectCollList();
            PrivUpdateRoofObjectIntersections(env, ObjectSearchScope.Document, null, ClipObjectType.Ceiling, ceiling, clippingElements2);
            BaseObjectCollList clippingElements3 = new BaseObjectCollList();
            ClipChimney(env, ObjectSearchScope.Document, null, ClipObjectType.Ceiling, ceiling, clippingElements3);

            // Walls, supports and rooms of the story that touch the ceiling are collected here;
            // they are the neighbours reclipped against the ceiling further down.
            BaseObjectCollList clippingElements4 = new BaseObjectCollList();
            CollectWallsToClip(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, cmpList1, clippingElements4);
            BaseObjectCollList clippingElements5 = new BaseObjectCollList();
            GetAndUpdateClipSupports(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, cmpList1, clippingElements5);
            BaseObjectCollList clippingElements6 = new BaseObjectCollList();
            ClipRoom(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, cmpList1, clippingElements6);

            // Roof windows are taken from the whole document and are used only when clipping the
            // internal claddings.
            BaseObjectCollList roofWindows = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoofWindow));

            // The ceiling itself is clipped first, against the openings, roofs and chimneys found
            // for it. The calls below then reclip the elements around it against the ceiling's new
            // solids.
            PrivUpdateCeilingIntersections(args, cmpList1, clippingElements1, clippingElements2, clippingElements3, false);
            // Walls of the ceiling's story are clipped against the ceiling; they are rebuilt first
            // only when no room is being created.
            ClipWalls(args, clippingElements4, cmpList1, clippingElements2, !createRoom);
            // Touched supports are clipped against the ceiling alone, with no roofs; false skips
            // rebuilding their solids before the clip.
            UpdateSupportIntersection(args, clippingElements5, null, cmpList1, false);
            // Rooms of the story touched by the ceiling are clipped against it and the roofs. Their
            // internal claddings are then collected and reclipped below.
            ClipRoom(args, clippingElements6, cmpList1, clippingElements2, null, null, true);

            // The internal claddings of the touched rooms are clipped against the ceiling, the
            // roof windows and the roof objects; chimneys and supports are passed as null.
            BaseObjectCollList collSup = AECManager.GetInternalCladdings(env, clippingElements6);
            ClipInternalCladding(args, collSup, cmpList1, roofWindows, null, null, clippingElements2, true);

            // Bearers of the ceiling's story, except upstand beams, are shifted vertically so that
            // their upper level, measured from the story level, lands on the ceiling level.
            foreach (IBaseObject o in env.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseBearer)))
            {
                BaseBearer girder = (BaseBearer)o;
                if (girder.Props.WallType != WallType.UpstandBeam)
                {
                    // Example: story level 3.0, girder upper level 5.3 and ceiling level 2.5 give
                    // 2.5 - (5.3 - 3.0) = 0.2, a shift of 0.2 upward; a vector near zero skips the
                    // move.
                    Vector3 u3VectorNew = new Vector3(0, 0, ceiling.Level - (girder.UpperLevel - story.Level));
                    if (!u3VectorNew.NearEqual(Vector3.zeroVector))
                    {
                        // The girder leaves the view manager before it moves and is reinserted
                        // afterwards, the same remove and insert bracket the clipping methods put
                        // around geometry changes.
                        env.Document.ViewManRemove(girder, false);

                        girder.Move(u3VectorNew, false);

                        env.Document.ViewManInsert(girder, false);
                    }
                }
            }
        }

        /// <summary>
        /// collects the floors of the given scope that intersect the given elements
        /// </summary>
        /// <param name="env"></param>
        /// <param name="scope"></param>
        /// <param name="roomContainer"></param>
        /// <param name="cType"></param>
        /// <param name="comps"></param>
        /// <returns>the intersecting floors</returns>
        private static BaseObjectCollList GetAndUpdateClipFloors(BEnvironment env, ObjectSearchScope scope, BaseObject roomContainer, ClipObjectType cType, BaseObjectCollList comps)
        {
            // Null or empty comps returns null, while an empty floor search returns that empty
            // list itself, so callers can get either null or a list back.
            if (comps == null || comps.Count == 0) return null;

            BaseObjectCollList floors = env.GetObjects(scope, roomContainer, typeof(BaseFloor));
            if (floors.Count == 0)
                return floors;

            BaseObjectCollList result = new BaseObjectCollList();

            // Each case casts every element of comps to the type that cType names, so comps must
            // hold only that type or the cast throws; a cType without a case gives an empty
            // result.
            switch (cType)
            {
                case ClipObjectType.Roof:
                    foreach (IBaseObject o in floors)
                    {
                        BaseFloor floor = (BaseFloor)o;
                        // The floor top is its working plane height plus its level and thickness.
                        // Example: plane 3.0, level 0.1 and thickness 0.2 give 3.3, which reaches
                        // a roof at level 2.0 whose cladding bottom starts at 1.0, since 3.3 >=
                        // 3.0.
                        double d_floorTop = floor.Foil.WorkingPlane.PlanePoint.z + floor.Level + floor.Thickness;

                        foreach (IBaseObject o2 in comps)
                        {
                            BaseRoof roof = (BaseRoof)o2;
                            // Roofs without a cladding bottom are skipped; AddUnique keeps a floor
                            // listed once even when several roofs reach it.
                            if (roof.RoofCladdingBottom != null && d_floorTop >= roof.GetLevelZ() + roof.RoofCladdingBottom.Min.z)
                                AECManager.AddUnique(result, floor);
                        }
                    }
                    break;
                case ClipObjectType.Wall:
                    foreach (IBaseObject o in floors)
                    {
                        BaseFloor floor = (BaseFloor)o;

                        foreach (IBaseObject o2 in comps)
                        {
                            BaseWall wall = (BaseWall)o2;
                            // A wall only counts for floors whose room sits in the wall's own
                            // story, and only if a point of its intersected top-view edges lies
                            // inside the floor contour.
                            if (floor.Room.Parent as BStory == wall.ParentStory && floor.Contour.IsAnyPointInside(wall.TopViewEdgesIntersected))
                                AECManager.AddUnique(result, floor);
                        }
                    }
                    break;
                case ClipObjectType.Bearer:
                    foreach (IBaseObject o in floors)
                    {
                        BaseFloor floor = (BaseFloor)o;

                        foreach (IBaseObject o2 in comps)
                        {
                            BaseBearer bearer = (BaseBearer)o2;
                            // Under beams are left out; every other bearer uses the same story and
                            // contour test as walls.
                            if (bearer.Props.WallType != WallType.UnderBeam)
                                if (floor.Room.Parent as BStory == bearer.ParentStory && floor.Contour.IsAnyPointInside(bearer.TopViewEdgesIntersected))
                                    AECManager.AddUnique(result, floor);
                        }
                    }
                    break;
                case ClipObjectType.Chimney:
                    foreach (IBaseObject o in floors)
                    {
                        BaseFloor floor = (BaseFloor)o;

                        BBox2 fBBox = floor.Contour.GetBBox();

                        foreach (IBaseObject o2 in comps)
                        {
                            BaseChimney b_chimney = (BaseChimney)o2;
                            // The chimney footprint is a width by depth box centred on the origin
                            // and moved into place by the chimney's transformation. It is tested
                            // against the 2D bounding box of the floor contour, so only boxes are
                            // compared, not the contour itself.
                            BBox2 chmBox = new BBox2(-0.5 * b_chimney.Width, -0.5 * b_chimney.Depth, 0.5 * b_chimney.Width, 0.5 * b_chimney.Depth);
                            chmBox.Transform(b_chimney.Transformation.Matrix);

                            if (fBBox.Intersect(chmBox))
                                AECManager.AddUnique(result, floor);
                        }
                    }
                    break;
                case ClipObjectType.Support:
                    foreach (IBaseObject o in floors)
                    {
                        BaseFloor floor = (BaseFloor)o;

                        BBox2 fBBox = floor.Contour.GetBBox();

                        foreach (IBaseObject o2 in comps)
                        {
                            BaseSupport support = (BaseSupport)o2;

                            // Supports use the same centred width by depth box and the same box
                            // test as chimneys.
                            BBox2 supBox = new BBox2(-0.5 * support.Width, -0.5 * support.Depth, 0.5 * support.Width, 0.5 * support.Depth);
                            supBox.Transform(support.Transformation.Matrix);

                            if (fBBox.Intersect(supBox))
                                AECManager.AddUnique(result, floor);
                        }
                    }
                    break;
            }

            return result;
        }

        /// <summary>
        /// clips the given floors against bearers, chimneys, supports, roofs and the walls of their rooms
        /// </summary>
        /// <param name="args"></param>
        /// <param name="floors"></param>
        /// <param name="walls"></param>
        /// <param name="chimneys"></param>
        /// <param name="supports"></param>
        /// <param name="roofs"></param>
        /// <param name="updateOpenings"></param>
        /// <param name="adjustContour"></param>
        private static void UpdateCeilingIntersection(UpdateIntersectionArgs args, BaseObjectCollList floors, BaseObjectCollList walls, BaseObjectCollList chimneys, BaseObjectCollList supports, BaseObjectCollList roofs, bool updateOpenings, bool adjustContour)
        {
            // Every item of floors is cast to BaseFloor. A null or empty list returns before any
            // progress sequence is started.
            if (floors == null || floors.Count == 0)
                return;

            args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strFloorPlural, floors.Count);

            // Two pools are kept. elementClippingSolids takes the solids of bearers and supports
            // and is not disposed here, while computedClippingSolids holds chimney clipping solids
            // and generated roof solids, which are disposed at the end.
            SolidCollList elementClippingSolids = null, computedClippingSolids = null;
            if (walls != null && walls.Count > 0)
            {
                foreach (IBaseObject o in walls)
                {
                    BaseWall w = (BaseWall)o;
                    // Only bearers are taken from walls and any other wall in that list is
                    // ignored; the walls of each floor's room are gathered separately below.
                    if (w is BaseBearer)
                    {
                        if (elementClippingSolids == null)
                            elementClippingSolids = new SolidCollList();
                        elementClippingSolids.AddRange(w.Solids);
                    }
                }
            }
            if (chimneys != null && chimneys.Count > 0)
            {
                foreach (IBaseObject o in chimneys)
                {
                    Solid s = ((BaseChimney)o).ClippingSolid;
                    // A chimney solid that cannot be computed is disposed at once and is not used
                    // for clipping.
                    if (!s.IsComputable)
                        s.Dispose();
                    else
                    {
                        if (computedClippingSolids == null)
                            computedClippingSolids = new SolidCollList();
                        computedClippingSolids.Add(s);
                    }
                }
            }
            if (supports != null && supports.Count > 0)
            {
                foreach (IBaseObject o in supports)
                {
                    BaseSupport s = (BaseSupport)o;
                    if (elementClippingSolids == null)
                        elementClippingSolids = new SolidCollList();
                    elementClippingSolids.AddRange(s.Solids);
                }
            }
            if (roofs != null && roofs.Count > 0)
            {
                // One roof solid, the part above the construction layer built from the active
                // foil, is generated for each roof.
                if (computedClippingSolids == null)
                    computedClippingSolids = new SolidCollList(roofs.Count);
                foreach (IBaseObject o in roofs)
                {
                    BaseRoof r = (BaseRoof)o;
                    computedClippingSolids.Add(AECManager.PrivGetRoofSolidFromActiveFoil(args.Environment, r, eRoofSolidTyp.AboveConstructionLayer, true, false, false));
                }
            }

            foreach (IBaseObject o in floors)
            {
                BaseFloor c = (BaseFloor)o;
                // Null floors and floors without solids are skipped without a progress step.
                if (c != null && c.Solids != null && c.Solids.Count != 0)
                {
                    args.ProgressNextElement();

                    // The floor leaves the view manager while its geometry changes and is put back
                    // in finally, even when clipping throws.
                    args.Document.ViewManRemove(c, false);

                    try
                    {
                        // Any contour adjustment to openings runs first, before the clipping
                        // steps.
                        if (adjustContour)
                            c.AdjustContourToOpenings(updateOpenings, null);

                        SolidCollList otherWallsClippingSolids = null;
                        // Walls of each floor's own room are gathered anew for every floor. A wall
                        // is used when the floor has a foil and neither foil ignores other foils,
                        // or when the wall shares the floor's foil.
                        foreach (IBaseObject wall in args.Environment.GetObjects(ObjectSearchScope.GivenObject, c.Room, typeof(BaseWall), true))
                        {
                            BaseWall b_wall = wall as BaseWall;
                            if (b_wall != null)
                            {
                                if ((c.Foil != null && !c.Foil.IgnoreOtherFoils && !b_wall.Foil.IgnoreOtherFoils) || b_wall.Foil == c.Foil)
                                {
                                    // Bearers already sit in elementClippingSolids, and room
                                    // dividers and dormer walls are not used to cut floors.
                                    if (!(b_wall is BaseBearer) && !(b_wall is DivideRoomWall) && !b_wall.IsDormerWall)
                                    {
                                        // Only computable solids whose volume is not within 1e-05
                                        // of zero are kept, so empty wall solids do not take part.
                                        foreach (Solid s in b_wall.Solids)
                                            if (s.IsComputable)
                                                if (!Torvolio.CyMath.Util.NearZero(s.Volume(), 1e-05))
                                                {
                                                    if (otherWallsClippingSolids == null)
                                                        otherWallsClippingSolids = new SolidCollList();
                                                    otherWallsClippingSolids.Add(s);
                                                }
                                    }
                                }
                            }
                        }

                        // Clipping runs in a fixed order: bearers and supports first, then
                        // chimneys and roofs, then the room's walls.
                        if (elementClippingSolids != null)
                            c.ClipAgainstSolids(elementClippingSolids);
                        if (computedClippingSolids != null)
                            c.ClipAgainstSolids(computedClippingSolids);
                        if (otherWallsClippingSolids != null)
                            c.ClipAgainstSolids(otherWallsClippingSolids);
                    }
                    catch (Exception ex)
                    {
                        // A failure is logged and the loop goes on with the next floor.
                        Torvolio.PrilaZo.Logging.Log(null, ex);
                    }
                    finally
                    {
                        args.Document.ViewManInsert(c, false);
                    }
                }
            }

            // The generated chimney and roof solids are released once every floor is done; bearer,
            // support and wall solids are not disposed.
            if (computedClippingSolids != null)
                computedClippingSolids.ClearAndDispose();
        }

        /// <summary>
        /// procedure to update the contour of a floor geometry (reaction to contour changes)
        /// </summary>
        /// <param name="args"></param>
        /// <param name="floor"></param>
        private static void UpdateIntersectionOfFloor(UpdateIntersectionArgs args, BaseFloor floor)
        {
            if (floor == null)
                return;

            // only active if progress flag is on...
            if (!clippingOn)
                return;

            BEnvironment env = args.Environment;

            // The floor is clipped against the upstand beams and supports of its story and against
            // every chimney in the document, with openings updated and the contour adjusted; no
            // roofs are passed.
            BStory story = GetStoryFromFoil(floor.Document, floor.Foil);
            BaseObjectCollList self = new BaseObjectCollList(2);
            self.Add(floor);

            BaseObjectCollList clippingSupports = env.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseSupport));
            BaseObjectCollList clippingChimneys = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseChimney));
            BaseObjectCollList clippingUpstandBeams = GetBearersOfType(env, ObjectSearchScope.GivenObject, story, WallType.UpstandBeam);

            UpdateCeilingIntersection(args, self, clippingUpstandBeams, clippingChimneys, clippingSupports, null, true, true);
        }

        private static void UpdateFloorIntersection(UpdateIntersectionArgs args, BaseFloor floor)
        {
        }

        /// <summary>
        /// updates all intersecting elements of a floor and its room
        /// </summary>
        /// <param name="args"></param>
        /// <param name="floor"></param>
        private static void UpdateIntersectionElementsOfFloor(UpdateIntersectionArgs args, BaseFloor floor)
        {
            if (floor == null)
                return;

            BEnvironment env = args.Environment;

            if (clippingOn)
            {
                BStory story = GetStoryFromFoil(floor.Document, floor.Foil);

                BaseObjectCollList self = new BaseObjectCollList(1);
                self.Add(floor);

                // Ceilings, upstand beams and supports come from the floor's story, while roofs,
                // chimneys and roof windows come from the whole document.
                BaseObjectCollList ceilings = PrivGetCeilingsCollList(env, ObjectSearchScope.GivenObject, story, true);
                BaseObjectCollList roofs = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
                BaseObjectCollList upstandBeams = GetBearersOfType(env, ObjectSearchScope.GivenObject, story, WallType.UpstandBeam);
                BaseObjectCollList chimneys = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseChimney));
                BaseObjectCollList supports = env.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseSupport));
                BaseObjectCollList roofWindows = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoofWindow));

                BaseObjectCollList rooms = new BaseObjectCollList(1);
                rooms.Add(floor.Room);

                // update intersections
                UpdateCeilingIntersection(args, self, upstandBeams, chimneys, supports, roofs, true, true);
                // The floor's room is clipped after the floor itself, against the story's
                // ceilings, the roofs, the supports and the chimneys.
                ClipRoom(args, rooms, ceilings, roofs, supports, chimneys, true);

                // The list holds the room's internal claddings, which are clipped last against the
                // same elements plus the roof windows.
                BaseObjectCollList intersectingRoofs = AECManager.GetInternalCladdings(env, rooms);
                ClipInternalCladding(args, intersectingRoofs, ceilings, roofWindows, chimneys, supports, roofs, true);
            }
        }

        /// <summary>
        /// procedure to update the stairwell of a stair in its story (reaction to changes in the stair object, e.g. moving fix or transfer handles)
        /// </summary>
        /// <param name="args"></param>
        /// <param name="stair"></param>
        private static void UpdateIntersectionOfStair(UpdateIntersectionArgs args, BaseStair stair)
        {
            if (stair == null)
                return;

            // only active if update-flag is on
            if (AECManager.clippingOn == true)
            {
                // update stairwell-contour in the corresponding story, if available
                BStory story = GetStoryFromFoil(stair.Document, stair.Foil);
                // Only a stair that has an aperture and lies in a known story makes the story
                // update its ceiling; other stair changes leave the ceiling as it is.
                if (story != null && stair.Aperture != null)
                {
                    story.UpdateCeiling();
                }
            }
        }

        /// <summary>
        /// collects the supports of the given scope that intersect the given roofs or ceilings
        /// </summary>
        /// <param name="env"></param>
        /// <param name="scope"></param>
        /// <param name="roomContainer"></param>
        /// <param name="cType"></param>
        /// <param name="comps"></param>
        /// <param name="content"></param>
        /// <returns>the filled content collection</returns>
        private static BaseObjectCollList GetAndUpdateClipSupports(BEnvironment env, ObjectSearchScope scope, BaseObject roomContainer, ClipObjectType cType, BaseObjectCollList comps, BaseObjectCollList content)
        {
            // Null or empty comps returns null, and no supports in scope returns that empty search
            // list rather than content. Otherwise content is filled and returned; it is not
            // cleared first, so earlier entries stay.
            if (comps == null || comps.Count == 0) return null;

            BaseObjectCollList supports = env.GetObjects(scope, roomContainer, typeof(BaseSupport));
            if (supports.Count == 0)
                return supports;

            // A cType other than Roof or Ceiling returns content unchanged.
            switch (cType)
            {
                case ClipObjectType.Roof:
                    foreach (IBaseObject o in supports)
                    {
                        BaseSupport support = (BaseSupport)o;

                        // In both cases, supports whose foil yields no story are skipped.
                        BStory supStory = AECManager.GetStoryFromFoil(env.Document, support.Foil);
                        if (supStory != null)
                        {
                            foreach (IBaseObject o2 in comps)
                            {
                                BaseRoof roof = (BaseRoof)o2;
                                // A cheap height test runs first: the support top, story level
                                // plus height, must reach the lowest point of the roof's cladding
                                // bottom. Example: level 3.0 and height 2.4 give 5.4, which
                                // reaches a roof at 4.0 with cladding bottom 1.0, since 5.4 >=
                                // 5.0.
                                if (roof.RoofCladdingBottom != null && supStory.Level + support.Height >= roof.GetLevelZ() + roof.RoofCladdingBottom.Min.z)
                                {
                                    // Only after that test passes is the roof solid built. Its
                                    // bounds are compared with the bounds of the support's hull
                                    // solid, and it is disposed right after each comparison.
                                    Solid roofSolid = AECManager.PrivGetRoofSolidFromActiveFoil(env, roof, eRoofSolidTyp.AboveConstructionLayer, true, false, false);
                                    if (roofSolid != null)
                                    {
                                        IBounds supportBounds = support.HullSolid.GetBounds();
                                        IBounds roofBounds = roofSolid.GetBounds();
                                        if (supportBounds.IntersectsBounds(roofBounds))
                                            AECManager.AddUnique(content, support);
                                        roofSolid.Dispose();
                                    }
                                }
                            }
                        }
                    }
                    break;
                case ClipObjectType.Ceiling:
                    foreach (IBaseObject o in supports)
                    {
                        BaseSupport support = (BaseSupport)o;

                        BStory supStory = AECManager.GetStoryFromFoil(env.Document, support.Foil);
                        if (supStory != null)
                        {
                            foreach (IBaseObject o2 in comps)
                            {
                                BaseCeiling ceiling = (BaseCeiling)o2;
                                BStory cStory = GetStoryFromFoil(ceiling.Document, ceiling.Foil);
                                // A ceiling only counts for supports in its own story.
                                if (cStory == supStory)
                                {
                                    // The footprint is the support's width by depth rectangle
                                    // centred on its origin and moved by its transformation; the
                                    // support counts when any corner of it lies inside the ceiling
                                    // contour.
                                    Poly2 bc = new Poly2();
                                    bc.Points.Add(new Vector2(-support.SupportProps.Width / 2, -support.SupportProps.Depth / 2));
                                    bc.Points.Add(new Vector2(support.SupportProps.Width / 2, -support.SupportProps.Depth / 2));
                                    bc.Points.Add(new Vector2(support.SupportProps.Width / 2, support.SupportProps.Depth / 2));
                                    bc.Points.Add(new Vector2(-support.SupportProps.Width / 2, support.SupportProps.Depth / 2));
                                    bc.Transform(support.Transformation.Matrix);
                                    if (ceiling.Contour.IsAnyPointInside(bc))
                                        AECManager.AddUnique(content, support);
                                }
                            }
                        }
                    }
                    break;
            }

            return content;
        }

        /// <summary>
        /// clips the given supports against roofs and ceilings
        /// </summary>
        /// <param name="args"></param>
        /// <param name="supports"></param>
        /// <param name="roofs"></param>
        /// <param name="ceilings"></param>
        /// <param name="constructSolids"></param>
        private static void UpdateSupportIntersection(UpdateIntersectionArgs args, BaseObjectCollList supports, BaseObjectCollList roofs, BaseObjectCollList ceilings, bool constructSolids)
        {
            if (supports == null || supports.Count == 0)
                return;

            args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strSupports, supports.Count);

            // Roof solids are generated here and disposed at the end, while ceiling solids are the
            // ceilings' own and are not disposed.
            SolidCollList ceilingClippingSolids = null, roofClippingSolids = null;
            if (roofs != null && roofs.Count > 0)
            {
                roofClippingSolids = new SolidCollList(roofs.Count);
                foreach (IBaseObject o in roofs)
                {
                    BaseRoof roof = (BaseRoof)o;
                    roofClippingSolids.Add(AECManager.PrivGetRoofSolidFromActiveFoil(args.Environment, roof, eRoofSolidTyp.AboveConstructionLayer, true, false, false));
                }
            }
            if (ceilings != null && ceilings.Count > 0)
            {
                ceilingClippingSolids = new SolidCollList();
                foreach (IBaseObject o in ceilings)
                {
                    BaseCeiling ceiling = (BaseCeiling)o;
                    ceilingClippingSolids.AddRange(ceiling.Solids);
                }
            }

            foreach (IBaseObject o in supports)
            {
                BaseSupport support = (BaseSupport)o;

                args.ProgressNextElement();

                args.Document.ViewManRemove(support, false);

                try
                {
                    // With constructSolids set, the support's solids are rebuilt before clipping.
                    // Roofs then cut before ceilings.
                    if (constructSolids)
                        support.ConstructSolidGeometry();
                    if (roofClippingSolids != null)
                        support.ClipAgainstSolids(roofClippingSolids);
                    if (ceilingClippingSolids != null)
                        support.ClipAgainstSolids(ceilingClippingSolids);
                }
                catch (Exception ex)
                {
                    // A failure is logged; the support still goes back into the view manager and
                    // the loop continues.
                    Torvolio.PrilaZo.Logging.Log(null, ex);
                }
                finally
                {
                    args.Document.ViewManInsert(support, false);
                }
            }

            if (roofClippingSolids != null)
                roofClippingSolids.ClearAndDispose();
        }

        // updates the intersections of support area
        private static void UpdateSupportApertures(UpdateIntersectionArgs args, BaseSupport support)
        {
            if (support == null)
                return;
            if (!clippingOn)
                return;

            BEnvironment env = args.Environment;

            // The support's own story supplies its ceilings, floors and touched rooms, while roof
            // objects touching it are searched across the whole document.
            BStory story = AECManager.GetStoryFromFoil(support.Document, support.Foil);
            BaseObjectCollList self = new BaseObjectCollList();
            self.Add(support);

            BaseObjectCollList clippingElements1 = new BaseObjectCollList();
            PrivUpdateRoofObjectIntersections(env, ObjectSearchScope.Document, null, ClipObjectType.Support, support, clippingElements1);

            BaseObjectCollList clippingElements2 = PrivGetCeilingsCollList(env, ObjectSearchScope.GivenObject, story, true);
            BaseObjectCollList clippingElements3 = env.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFloor));
            BaseObjectCollList clippingElements4 = new BaseObjectCollList();
            ClipRoom(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Support, self, clippingElements4);

            // The support is clipped against those roofs and ceilings without rebuilding its
            // solids. Then the story's floors, the touched rooms and their internal claddings are
            // clipped against the support alone.
            UpdateSupportIntersection(args, self, clippingElements1, clippingElements2, false);
            // All floors of the story are passed, not only those the support touches; openings are
            // not updated, but contours are adjusted.
            UpdateCeilingIntersection(args, clippingElements3, null, null, self, null, false, true);

            ClipRoom(args, clippingElements4, null, null, self, null, true);

            BaseObjectCollList clippingElements5 = AECManager.GetInternalCladdings(env, clippingElements4);
            ClipInternalCladding(args, clippingElements5, null, null, null, self, null, false);
        }

        /// <summary>
        /// Reclips the floors, rooms and internal claddings that a support touches in the story of
        /// the given foil, which need not be the support's own foil.
        /// </summary>
        private static void UpdateSupportWithFoil(UpdateIntersectionArgs args, BaseSupport support, BFoil f)
        {
            if (support == null)
                return;

            if (!clippingOn)
                return;

            if (f == null)
                return;
            BEnvironment env = args.Environment;

            // The story is taken from f rather than from the support's foil; a null foil or a foil
            // without a story means nothing happens.
            BStory story = AECManager.GetStoryFromFoil(support.Document, f);
            if (story == null)
                return;

            // The story's other supports act as clipping elements. The support itself is removed
            // from that list, so the floors, rooms and claddings below are reclipped without it.
            BaseObjectCollList elements = env.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseSupport));
            elements.Remove(support);

            BaseObjectCollList clippingElements1 = new BaseObjectCollList();
            clippingElements1.Add(support);

            // Floors are chosen by footprint box overlap and rooms through ClipRoom, both for this
            // support. The remaining lists hold upstand beams, chimneys, roof objects touching the
            // support, ceilings and roof windows.
            BaseObjectCollList clippingElements2 = GetAndUpdateClipFloors(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Support, clippingElements1);

            BaseObjectCollList clippingElements3 = new BaseObjectCollList();
            ClipRoom(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Support, clippingElements1, clippingElements3);

            BaseObjectCollList clippingElements4 = GetBearersOfType(env, ObjectSearchScope.GivenObject, story, WallType.UpstandBeam);
            BaseObjectCollList clippingElements5 = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseChimney));

            BaseObjectCollList clippingElements6 = new BaseObjectCollList();
            PrivUpdateRoofObjectIntersections(env, ObjectSearchScope.Document, null, ClipObjectType.Support, support, clippingElements6);

            BaseObjectCollList clippingElements7 = PrivGetCeilingsCollList(env, ObjectSearchScope.GivenObject, story, true);
            BaseObjectCollList clippingElements8 = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoofWindow));

            // The touched floors are reclipped first, then the touched rooms, then those rooms'
            // internal claddings, each against its own set of clipping lists.
            UpdateCeilingIntersection(args, clippingElements2, clippingElements4, clippingElements5, elements, clippingElements6, true, true);
            ClipRoom(args, clippingElements3, clippingElements7, clippingElements6, elements, clippingElements5, true);

            BaseObjectCollList clippingElements9 = AECManager.GetInternalCladdings(env, clippingElements3);
            ClipInternalCladding(args, clippingElements9, clippingElements7, clippingElements8, clippingElements5, elements, clippingElements6, true);
        }

        /// <summary>
        /// updates all intersection elements of a support in its own foil and in its surroundings
        /// </summary>
        /// <param name="args"></param>
        /// <param name="support"></param>
        private static void UpdateIntersectionElementsOfSupport(UpdateIntersectionArgs args, BaseSupport support)
        {
            if (support == null)
                return;

            if (!clippingOn)
                return;

            // The surroundings are first reclipped against everything except this support. Only
            // then does UpdateSupportApertures clip the support and cut the story's floors, rooms
            // and claddings with it.
            UpdateSupportWithFoil(args, support, support.Foil);
            UpdateSupportApertures(args, support);
        }

        /// <summary>
        /// Adds to content the openings in the given scope whose bounds overlap a ceiling's solids.
        /// Only the Ceiling type is handled; any other cType adds nothing.
        /// </summary>
        private static void GetAndUpdateClipObjects(BEnvironment env, ObjectSearchScope scope, BaseObject roomContainer, ClipObjectType cType, BaseObject comp, BaseObjectCollList content)
        {
            if (comp == null || content == null) return;

            // The list named floors holds the openings found in scope.
            BaseObjectCollList floors = env.GetObjects(scope, roomContainer, typeof(BaseOpening), true);
            if (floors.Count == 0)
                return;

            if (cType == ClipObjectType.Ceiling)
            {
                BaseCeiling ceiling = comp as BaseCeiling;
                if (ceiling == null)
                    return;
                // A ceiling with no solids adds nothing.
                if (ceiling.Solids == null || ceiling.Solids.Count == 0)
                    return;
                // The ceiling's solids are merged into one solid so that a single bounds test
                // covers all of them.
                Solid cmpSolid = new Solid(ceiling.Solids[0]);
                for (int i = 1; i < ceiling.Solids.Count; i++)
                    cmpSolid.Union(ceiling.Solids[i]);

                foreach (BaseOpening bOpening in floors)
                {
                    // Only openings with a solid are checked, and openings whose parent is a wall
                    // are left out.
                    if (bOpening.OpeningSolid != null)
                        if (!(bOpening.Parent is BaseWall))
                        {
                            // Only bounds are compared, so an opening whose bounds overlap the
                            // ceiling's bounds is added even if the two solids never meet.
                            IBounds wallBounds = bOpening.OpeningSolid.GetBounds();
                            IBounds ceilingBounds = cmpSolid.GetBounds();
                            if (wallBounds.IntersectsBounds(ceilingBounds))
                                AECManager.AddUnique(content, bOpening);
                        }
                }
            }
        }
    }
}
