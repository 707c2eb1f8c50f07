using System.Collections.Generic;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

namespace Torvolio.CaltaRa
{
    public sealed partial class AECManager
    {
        /// <summary>
        /// Rebuilds the walls of the given story, or of the whole document when story is null, and
        /// clips them again against the ceilings of that scope and every roof of the document.
        /// With clipping off the walls are only rebuilt.
        /// </summary>
        private static void RebuildWalls(UpdateIntersectionArgs args, BStory story)
        {
            BEnvironment environment = args.Environment;
            ObjectSearchScope scope = story == null ? ObjectSearchScope.Document : ObjectSearchScope.GivenObject;
            BaseObjectCollList walls = environment.GetObjects(scope, story, typeof(BaseWall), true);
            if (walls.Count == 0)
                return;
            if (!clippingOn)
            {
                foreach (IBaseObject item in walls)
                {
                    BaseWall wall = (BaseWall)item;
                    args.Document.ViewManRemove(wall, false);
                    wall.Rebuild(false, false);
                    args.Document.ViewManInsert(wall, false);
                }
                return;
            }
            BaseObjectCollList ceilings = PrivGetCeilingsCollList(environment, scope, story, true);
            BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
            // ClipWalls rebuilds each wall before clipping it (last argument true).
            ClipWalls(args, walls, ceilings, roofs, true);
        }

        /// <summary>
        /// Joins a moved, rotated or mirrored wall again on its foil after FinalizeTransformElements
        /// has taken it out of the story's rooms, and builds the rooms it now closes. A rotated or
        /// mirrored wall may run the other way, so then every other wall of the foil is joined
        /// again from scratch instead of only its former neighbours. The rooms deleted before are
        /// kept for the next wall unless clearDeletedRooms is set, so their data passes on to the
        /// new rooms.
        /// </summary>
        private static void PostProcessTransformedWall(UpdateIntersectionArgs args, BaseWall wall, bool mirrored, bool adjustItselfOnly, bool clearDeletedRooms)
        {
            if (wall == null || wall.IsInterim)
                return;
            BEnvironment environment = args.Environment;
            BFoil foil = wall.Foil;
            if (foil == null)
                foil = environment.CurrentBuilding.CurrentStory.CurrentFoil;
            BStory story = GetStoryFromFoil(wall.Document, foil);
            if (story == null || wall.Props == null)
                return;
            BaseObjectCollList affected = new BaseObjectCollList();
            if (!adjustItselfOnly && wall.IntersectionMode != IntersectionMode.AdjustItselfOnly)
            {
                wall.Reset();
                WallIntersector.RemoveOneWallEx(wall, foil, story, !mirrored, affected);
                WallIntersector.AddOneWall(wall, foil, IntersectionMode.Always, false, true, affected, true);
                if (!(wall is BaseBearer) && !(wall is BaseStripFoundation))
                    story.AddNewWall(wall, affected, clearDeletedRooms);
                WallLayoutIntersector.AddOneWall(wall, foil, false, false, false, affected);
                WallLayoutIntersector.IntersectAll(foil, affected);
            }
            if (!affected.Contains(wall))
                affected.Add(wall);
            foreach (IBaseObject item in affected)
                ((BaseWall)item).UpdateInnerSegmentData();
            if (!(wall is BaseBearer))
                UpdateRoomFloors(environment, affected);
            if (!clippingOn)
                return;
            BaseObjectCollList ceilings = PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, story, true);
            BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
            CollectWallsToClip(environment, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, ceilings, affected);
            CollectWallsToClip(environment, ObjectSearchScope.GivenObject, story, ClipObjectType.Roof, roofs, affected);
            ClipWalls(args, affected, ceilings, roofs, true);
        }

        /// <summary>
        /// True for an element outside the intersection logic whose geometry still follows the
        /// height of its story: it lies on a foil of a story, so a change of the story moves or
        /// resizes it, and it must be rebuilt and mutated again.
        /// </summary>
        private static bool IsHandledByAecManagerIntersectionHeightDependant(AECElement element)
        {
            if (element == null || element.Document == null || element.Foil == null)
                return false;
            return GetStoryFromFoil(element.Document, element.Foil) != null;
        }

        /// <summary>
        /// Restores the link between openings and the elements that host them (walls, roofs,
        /// ceilings...) on the given story, or in the whole document when story is null: an
        /// opening whose host does not list it is added to the host's openings and cut out of
        /// the host's solids again.
        /// </summary>
        private static void UpdateBAttachedHostObjects(UpdateIntersectionArgs args, BStory story)
        {
            BEnvironment environment = args.Environment;
            ObjectSearchScope scope = story == null ? ObjectSearchScope.Document : ObjectSearchScope.GivenObject;
            Dictionary<AECElement, List<BaseOpening>> hosts = new Dictionary<AECElement, List<BaseOpening>>();
            foreach (IBaseObject item in environment.GetObjects(scope, story, typeof(BaseOpening), true))
            {
                BaseOpening opening = (BaseOpening)item;
                AECElement host = opening.Parent as AECElement;
                if (host == null || host.Openings.Contains(opening))
                    continue;
                host.AddOpening(opening);
                if (!hosts.TryGetValue(host, out List<BaseOpening> openings))
                    hosts.Add(host, openings = new List<BaseOpening>());
                openings.Add(opening);
            }
            foreach (KeyValuePair<AECElement, List<BaseOpening>> pair in hosts)
            {
                args.Document.ViewManRemove(pair.Key, false);
                foreach (BaseOpening opening in pair.Value)
                    pair.Key.CutOutOpening(opening);
                args.Document.ViewManInsert(pair.Key, false);
            }
        }
    }
}
