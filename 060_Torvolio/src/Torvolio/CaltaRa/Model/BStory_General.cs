/*
 * Derives a storey's rooms, outer outlines, automatic ceilings and quantities from the wall
 * segments on its layers. Rooms are found by tracing rings of wall segments through their Next
 * links (ContourFormedFromWall, RoomContourFormed). AddNewWall, DeleteWall and
 * BuildRoomsFromWallSides move the rooms a change touches into deletedRooms and deletedRoomTexts,
 * create new ones into newRooms, let the new rooms take over the old ones' data and texts, then
 * reassign segment references. Outer outlines are traced the same way and feed the ceiling, area,
 * length and volume, and level and height changes are pushed down to the elements on the AEC
 * layers.
 */
using System;
using System.Collections;
using System.Linq;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Ceiling;
using Torvolio.CaltaRa.Elements.Layer;

namespace Torvolio.CaltaRa.Model
{
    partial class BStory
    {
        /// <summary>
        /// Puts each layer back into the document and re-attaches AEC layers and their stairs to
        /// this storey; FinalizeInsert calls it after a restore.
        /// </summary>
        public void InsertAllFoils()
        {
            foreach (IBaseObject foil in this.foils.BaseObjectList)
            {
                if (foil as BFoil != null)
                {
                    Document.AddFoil((BFoil)foil, true);
                }
                // The layers are this storey's (Undo's copy of a changed storey takes them over).
                if (foil is BFoilAEC)
                {
                    ((BFoilAEC)foil).Story = this;
                    // and of their stairs, which take its height again (Undo put them back on the storey it replaced)
                    foreach (BaseStair stair in ((BFoilAEC)foil).BaseObjectList.OfType<BaseStair>().ToList())
                    {
                        stair.ParentStory = this;
                        stair.OnStoryHeightChanged(this, 0);
                    }
                }
            }
        }

        /// <summary>
        /// Finds the room whose contour has the same points as poly. Each room contour is copied
        /// and given poly's winding first, so the direction of travel does not matter. The room
        /// must lie on the given layer unless that layer ignores other layers, in which case a room
        /// on any layer matches. Returns null if nothing matches or foil is null.
        /// </summary>
        public BRoom RoomFromContour(Poly2 poly, BFoilAEC foil)
        {
            BRoom room;

            foreach (BRoom room1 in this.rooms)
            {
                room = room1;
                Poly2 poly2 = new Poly2(room.Contour);
                poly2.Winding = poly.Winding;
                if (foil != null && poly2.AllPointsEqual(poly, true) && (foil.Props.IgnoreOtherFoils || foil == room.Foil))
                {
                    return room;
                }
            }

            return null;
        }

        public void UpdateCeiling()
        {
            this.RebuildCeiling(null, false);
        }

        /// <summary>
        /// reactive is passed on to AECManager.ChangeElement for each ceiling that is reused.
        /// </summary>
        public void UpdateCeiling(bool reactive)
        {
            this.RebuildCeiling(null, reactive);
        }

        /// <summary>
        /// Sums the wall areas along one outer outline. The walk starts at the first outside-facing
        /// segment of an outer wall not yet in handledWalls, follows Next links and adds each
        /// segment's GetArea with side order true, then false. It stops on returning to the start,
        /// at a repeated segment, at a broken chain or at the first inside segment. Walls met are
        /// added to handledWalls so a later call starts on another outline; 0 means no outline was
        /// left.
        /// </summary>
        public double GetOutlineArea(BaseObjectCollList handledWalls)
        {
            double area = 0;

            BEnvironment environment = AECManager.GetEnvironment(this.Document);

            BaseObjectCollList walls = environment.GetObjects(ObjectSearchScope.GivenObject, this, typeof(BaseWall));
            BaseWall wallToStart = null;

            foreach (BaseWall wall in walls)
            {
                if (wall.IsCompletelyOutside() == false && wall.IsOuterWall() && !handledWalls.Contains(wall))
                {
                    wallToStart = wall;
                    break;
                }
            }

            if (wallToStart == null)
            {
                return 0;
            }

            WallSegment wallSegment = null;
            for (int side = 0; side < 4; side += 2)
            {
                for (int j = 0; j < wallToStart.WallSides[side].Segments.Count; j++)
                {
                    if (!wallToStart.WallSides[side].Segments[j].IsInside)
                    {
                        wallSegment = wallToStart.WallSides[side].Segments[j];
                        break;
                    }
                }

                if (wallSegment != null)
                {
                    break;
                }
            }

            if (wallSegment == null)
            {
                return 0;
            }

            ArrayList wallSideOrder = new ArrayList(2);
            wallSideOrder.Add(true);
            wallSideOrder.Add(false);

            area += wallSegment.GetArea(wallSideOrder);

            WallSegment wallSegment2 = wallSegment.Next;

            BaseList<WallSegment> handledWallSegments = new BaseList<WallSegment>();
            handledWallSegments.Add(wallSegment);

            if (!handledWalls.Contains(wallSegment.WallSide.Owner))
            {
                handledWalls.Add(wallSegment.WallSide.Owner);
            }

            while (wallSegment2 != null && wallSegment2 != wallSegment && (handledWallSegments.ContainsReference(wallSegment2) == false))
            {
                handledWallSegments.Add(wallSegment2);

                if (!handledWalls.Contains(wallSegment2.WallSide.Owner))
                {
                    handledWalls.Add(wallSegment2.WallSide.Owner);
                }

                if (wallSegment2.p1.NearEqual(wallSegment.p1) && wallSegment2.p2.NearEqual(wallSegment.p2))
                {
                    break;
                }
                else if (!Util.NearZero(wallSegment2.Length))
                {
                    if (wallSegment2.IsInside)
                    {
                        break;
                    }

                    area += wallSegment2.GetArea(wallSideOrder);

                    wallSegment2 = wallSegment2.Next;
                }
                else
                {
                    wallSegment2 = wallSegment2.Next;
                }
            }


            return area;
        }

        public double GetOutlineArea()
        {
            BaseObjectCollList handledWalls = new BaseObjectCollList();
            return this.GetOutlineArea(handledWalls);
        }

        /// <summary>
        /// Traces one closed outline of outer walls, like GetBuildingContour but with the walls the
        /// environment finds for this storey. Returns null when the storey has no rooms, no outer
        /// wall is left outside handledWalls, or fewer than three corners result. Each wall passed,
        /// the start wall included, is added to handledWalls, so repeated calls move on to other
        /// outlines.
        /// </summary>
        public Poly2 GetOutlineContour(BaseObjectCollList handledWalls)
        {
            Poly2 outlineContour = new Poly2();

            BEnvironment environment = AECManager.GetEnvironment(this.Document);

            BaseObjectCollList walls = environment.GetObjects(ObjectSearchScope.GivenObject, this, typeof(BaseWall));
            BaseWall wallToStart = null;

            if (this.rooms.Count == 0)
            {
                return null;
            }

            foreach (BaseWall wall in walls)
            {
                if (wall.WallSides != null && wall.IsCompletelyOutside() == false && wall.IsOuterWall() && !handledWalls.Contains(wall))
                {
                    wallToStart = wall;
                    break;
                }
            }

            if (wallToStart == null)
            {
                return null;
            }

            WallSegment wallSegment = null;
            for (int side = 0; side < 4; side += 2)
            {
                for (int j = 0; j < wallToStart.WallSides[side].Segments.Count; j++)
                {
                    if (!wallToStart.WallSides[side].Segments[j].IsInside)
                    {
                        wallSegment = wallToStart.WallSides[side].Segments[j];
                        break;
                    }
                }

                if (wallSegment != null)
                {
                    break;
                }
            }

            if (wallSegment == null)
            {
                return null;
            }

            outlineContour.Points.Add(wallSegment.p1);
            WallSegment wallSegment2 = wallSegment.Next;

            // start is true at the first check, so a DivideRoomWall after the start segment is
            // bypassed by jumping to the segment that starts where the start segment ends.
            bool start = true;

            BaseList<WallSegment> handledWallSegments = new BaseList<WallSegment>();
            handledWallSegments.Add(wallSegment);

            if (!handledWalls.Contains(wallSegment.WallSide.Owner))
            {
                handledWalls.Add(wallSegment.WallSide.Owner);
            }

            if (wallSegment2 != null)
            {
                WallSegment divideWallSegment = null;
                if (start && wallSegment2.WallSide.Owner is DivideRoomWall)
                {
                    start = false;
                    divideWallSegment = BStory.FindFollowingSegment(walls, wallSegment);
                }
                else if (!start && wallSegment2.WallSide.Owner is DivideRoomWall)
                {
                    start = true;
                    divideWallSegment = BStory.FindFollowingSegment(walls, wallSegment);
                }

                if (divideWallSegment != null)
                {
                    wallSegment2 = divideWallSegment;
                }
            }

            // Same stop rules as in GetBuildingContour: a broken chain, the start segment or a
            // segment already visited ends the walk.
            while (wallSegment2 != null && wallSegment2 != wallSegment && (handledWallSegments.ContainsReference(wallSegment2) == false))
            {
                BaseWall wall = wallSegment2.WallSide.Owner;
                wall.BuildEdgesFromSegments(false);
                int side = 0;
                switch (wallSegment2.WallSide.Location)
                {
                    case WallFaceLocation.Right:
                        {
                            side = 0;
                            break;
                        }
                    case WallFaceLocation.Rear:
                        {
                            side = 1;
                            break;
                        }
                    case WallFaceLocation.Left:
                        {
                            side = 2;
                            break;
                        }
                    case WallFaceLocation.Front:
                        {
                            side = 3;
                            break;
                        }
                }


                // Same face re-match as in GetBuildingContour: a same-face segment sharing exactly
                // one end point, or both when the linked one has no Next, replaces the linked
                // segment.
                if (wall.WallSides[side].Segments != null)
                {
                    foreach (WallSegment segment in wall.WallSides[side].Segments)
                    {
                        if (segment.p1.NearEqual(wallSegment2.p1) && !segment.p2.NearEqual(wallSegment2.p2))
                        {
                            handledWallSegments.Add(wallSegment2);
                            wallSegment2 = segment;
                            break;
                        }
                        else if (!segment.p1.NearEqual(wallSegment2.p1) && segment.p2.NearEqual(wallSegment2.p2))
                        {
                            handledWallSegments.Add(wallSegment2);
                            wallSegment2 = segment;
                            break;
                        }
                        else if (segment.p1.NearEqual(wallSegment2.p1) && segment.p2.NearEqual(wallSegment2.p2) && (wallSegment2.Next == null))
                        {
                            handledWallSegments.Add(wallSegment2);
                            wallSegment2 = segment;
                            break;
                        }
                    }
                }

                handledWallSegments.Add(wallSegment2);

                if (!handledWalls.Contains(wallSegment2.WallSide.Owner))
                {
                    handledWalls.Add(wallSegment2.WallSide.Owner);
                }

                if (wallSegment2.p1.NearEqual(wallSegment.p1) && wallSegment2.p2.NearEqual(wallSegment.p2))
                {
                    break;
                }
                else if (wall.IntersectionMode != IntersectionMode.AdjustItselfOnly)
                {
                    if (!Util.NearZero(wallSegment2.Length))
                    {
                        outlineContour.Points.Add(wallSegment2.p1);
                        wallSegment2 = wallSegment2.Next;
                    }
                    else
                    {
                        wallSegment2 = wallSegment2.Next;
                    }
                }
                else
                {
                    wallSegment2 = wallSegment2.Next;
                }
            }

            if (outlineContour.PointCount < 3)
            {
                return null;
            }


            return outlineContour;

        }

        public Poly2 GetOutlineContour()
        {
            BaseObjectCollList handledWalls = new BaseObjectCollList();
            return this.GetOutlineContour(handledWalls);
        }

        /// <summary>
        /// Collects the storey's outer outlines by calling GetOutlineContour with one shared
        /// handledWalls list until it returns null. Each outline found adds its start wall, which
        /// was not yet in the list, so the loop ends. E.g. two detached buildings on one storey
        /// give two contours.
        /// </summary>
        public Poly2List GetOutlineContours()
        {
            Poly2List outLineContours = new Poly2List();
            BaseObjectCollList affectedWalls = new BaseObjectCollList();
            Poly2 contour = this.GetOutlineContour(affectedWalls);
            while (contour != null)
            {
                outLineContours.Add(contour);
                contour = this.GetOutlineContour(affectedWalls);
            }

            return outLineContours;
        }

        /// <summary>
        /// Gathers the objects on the storey's layers; with transformBuilding set, floors,
        /// ceilings, rooms and room texts are left out.
        /// </summary>
        public BaseObjectCollList GetObjects(bool transformBuilding)
        {
            BaseObjectCollList objects = new BaseObjectCollList();
            foreach (BFoil foil in this.Foils.BaseObjectList)
            {
                foreach (BaseObject obj in foil.BaseObjectList)
                {
                    if (transformBuilding == true &&
                        (obj as BaseFloor != null || obj as BaseCeiling != null || obj as BRoom != null || obj as BRoomText != null))
                    {
                        continue;
                    }

                    objects.Add(obj);
                }
            }

            return objects;
        }

        /// <summary>
        /// Moves the contents of the AEC layers up or down by offset, e.g. 0.5 raises a layer's
        /// plane from 3.0 to 3.5. Top-level AEC elements handle the change through
        /// OnStoryLevelChanged, AEC elements with a parent are skipped, and other objects are moved
        /// by (0, 0, offset). Each object leaves the views before its update and returns
        /// afterwards, also when the update throws; the error is logged.
        /// </summary>
        public void AdjustLevel(double offset)
        {
            bool dis = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

            try
            {
                foreach (BaseObject foil in this.Foils.BaseObjectList)
                {
                    BFoilAEC foilAEC = foil as BFoilAEC;

                    if (foilAEC != null)
                    {
                        foilAEC.WorkingPlane.PlanePoint.z += offset;

                        // Iterates a copy, so the loop stays valid if an update changes the
                        // layer's list.
                        BaseObjectCollList baseObjects = new BaseObjectCollList(foilAEC.BaseObjectList);

                        foreach (BaseObject baseObject in baseObjects)
                        {
                            Document.ViewManRemove(baseObject, false);

                            try
                            {
                                AECElement aecModel = baseObject as AECElement;
                                if (aecModel != null)
                                {
                                    if (aecModel.Parent == null)
                                    {
                                        aecModel.OnStoryLevelChanged(this, offset);
                                    }
                                }
                                else
                                {
                                    baseObject.Move(new Vector3(0.0, 0.0, offset), false);
                                }
                            }
                            catch (Exception ex)
                            {
                                Logging.Log(this, "AdjustLevel", ex, LoggingType.Error);
                            }

                            Document.ViewManInsert(baseObject, false);
                        }
                    }
                }
            }
            finally
            {
                if (dis)
                {
                    Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Tells top-level AEC elements on the AEC layers that the storey height changed by offset,
        /// taking each out of the views while it updates. Other objects and child elements are left
        /// alone.
        /// </summary>
        public void AdjustHeight(double offset)
        {
            bool dis = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

            try
            {
                foreach (BaseObject foil in this.Foils.BaseObjectList)
                {
                    BFoilAEC foilAEC = foil as BFoilAEC;

                    if (foilAEC != null)
                    {
                        foreach (BaseObject baseObject in foilAEC.BaseObjectList)
                        {
                            if (baseObject as AECElement == null)
                            {
                                continue;
                            }

                            AECElement aecModel = baseObject as AECElement;
                            if (aecModel.Parent == null)
                            {
                                Document.ViewManRemove(baseObject, false);
                                aecModel.OnStoryHeightChanged(this, offset);
                                Document.ViewManInsert(baseObject, false);
                            }
                        }
                    }
                }
            }
            finally
            {
                if (dis)
                {
                    Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Lowest working-plane z among the storey's layers; Double.MaxValue if it has none.
        /// </summary>
        public double GetLowestLevel()
        {
            double level = Double.MaxValue;

            foreach (BaseObject foil in this.foils.BaseObjectList)
            {
                BFoil bfoil = foil as BFoil;
                if (bfoil != null)
                {
                    level = Math.Min(level, bfoil.WorkingPlane.PlanePoint.z);
                }
            }

            return level;
        }

        /// <summary>
        /// Takes a room out of everything the storey tracks: apartment room lists, used room
        /// numbers, rooms and newRooms. Then it removes the room from the document without an undo
        /// entry. A null room is ignored.
        /// </summary>
        public void RemoveRoom(BRoom room)
        {
            if (room == null)
            {
                return;
            }

            foreach (BApartment apartment in room.Building.Apartments)
            {
                if (apartment.Props.Rooms.Contains(room))
                {
                    apartment.Props.Rooms.Remove(room);
                }
            }

            roomNumbers.Remove(room.Number);
            this.Rooms.Remove(room);

            if (newRooms.Contains(room))
            {
                newRooms.Remove(room);
            }

            Document.Remove(room, Document.UndoMode.IgnoreUndo);
        }

        /// <summary>
        /// Removes a layer from the document and from the storey. With more than one layer, a
        /// neighbour becomes current and active first: the one before it, or the one after when it
        /// is first. E.g. removing B from A, B, C selects A, and removing A selects B. Unless
        /// removeLastFoil is set, removing the last layer creates a fresh default layer.
        /// </summary>
        public void RemoveFoil(BFoil foil, bool removeLastFoil, Document.UndoMode undoMode)
        {
            if (this.foils.BaseObjectList.Count > 1)
            {
                int num = this.foils.BaseObjectList.IndexOf(foil);
                if (num != 0)
                {
                    num--;
                }
                else
                {
                    num++;
                }

                this.currentFoil = (BFoil)this.foils.BaseObjectList[num];
                Application.ActiveViewMap.ActiveFoil = this.currentFoil;
            }

            Document.Remove(foil, undoMode);

            this.foils.BaseObjectList.Remove(foil);

            if (!removeLastFoil && this.foils.BaseObjectList.Count == 0)
            {
                this.CreateDefaultFoil();
            }
        }

        /// <summary>
        /// Returns a height for a plan position, absolute or, with relative, measured from the
        /// storey level. Unfinished floor is the storey level. Finished floor uses the room at pos;
        /// without a room, FinishedFloorEvenWithoutRoom adds the floor preset and other types fall
        /// back to the storey level. Ceiling types use the ceiling at pos and otherwise the storey
        /// top: e.g. level 3.0 and height 2.8 give 5.8, or 2.8 relative.
        /// </summary>
        public double LevelAtPos(Vector2 pos, StoryLevelType levelType, bool relative)
        {
            BEnvironment environment = null;

            if (this.Building != null)
            {
                environment = this.Building.Environment;
            }

            if (environment == null)
            {
                environment = AECManager.GetEnvironment(this.objectDocument);
            }

            StoryProperties props = this.Props;

            // A storey without StoryProperties logs a warning and answers 0.
            if (props == null)
            {
                Logging.Log(this, "LevelAtPos", "Story without properties!", LoggingType.Warning);
                return 0;
            }

            switch (levelType)
            {
                case StoryLevelType.UnfinishedFloor:
                    {
                        if (relative)
                        {
                            return 0;
                        }

                        return Level;
                    }
                case StoryLevelType.FinishedFloorEvenWithoutRoom:
                default:
                    {
                        BRoom room = environment.GetObjectAtPos(ObjectSearchScope.GivenObject, this, typeof(BRoom), pos) as BRoom;
                        if (room != null)
                        {
                            // A room's level is absolute, so the storey level is subtracted for a
                            // relative answer; a ceiling's level is relative to the storey, so it
                            // is added for an absolute one.
                            if (relative)
                            {
                                return room.Level - Level;
                            }

                            return room.Level;
                        }

                        if (levelType == StoryLevelType.FinishedFloorEvenWithoutRoom)
                        {
                            if (relative)
                            {
                                return (double)props.FloorHeightPreset;
                            }

                            return Level + (double)props.FloorHeightPreset;
                        }

                        if (relative)
                        {
                            return 0;
                        }

                        return Level;
                    }
                case StoryLevelType.FinishedCeiling:
                case StoryLevelType.UnfinishedCeiling:
                    {
                        BaseCeiling ceiling = environment.GetObjectAtPos(ObjectSearchScope.GivenObject, this, typeof(BaseCeiling), pos) as BaseCeiling;
                        if (ceiling != null)
                        {
                            if (relative)
                            {
                                return ceiling.Level;
                            }

                            return Level + ceiling.Level;
                        }

                        // No ceiling at this position: the storey top stands in for it.
                        goto case StoryLevelType.StoryTopLevel;
                    }
                case StoryLevelType.StoryTopLevel:
                    {
                        if (relative)
                        {
                            return Height;
                        }

                        return Level + Height;
                    }
            }
        }

        /// <summary>
        /// Returns the smallest positive number not yet used on this storey and reserves it: with
        /// 1, 2 and 4 in use it returns 3, and 3 is then taken.
        /// </summary>
        public int NextRoomNumber()
        {
            int num = 1;

            while (true)
            {
                if (!this.roomNumbers.Contains(num))
                {
                    break;
                }
                num++;
            }

            this.roomNumbers.Add(num);

            return num;
        }

        public void AddRoof(BaseRoof roof)
        {
            if (roof == null)
            {
                throw new BaseArgumentNullException("roof");
            }

            AddReferenceTo(roof);
        }

        /// <summary>
        /// Finds the rooms that a newly added wall closes. Each segment of its right face, then of
        /// its left face, starts a ring trace. A ring that closes replaces the rooms its segments
        /// referenced with one new room, and the owners of the ring's side segments that have no
        /// parent are added to affectedWalls. New rooms then take over the replaced rooms' data and
        /// segment references are reassigned. Dormer walls are ignored.
        /// </summary>
        public void AddNewWall(BaseWall wall, BaseObjectCollList affectedWalls, bool clearDeletedRooms)
        {
            if (wall == null)
            {
                throw new BaseArgumentNullException("wall");
            }

            if (affectedWalls == null)
            {
                throw new BaseArgumentNullException("affectedWalls");
            }

            if (wall.IsDormerWall)
            {
                return;
            }

            // newRooms must hold only the rooms created by this call, because the takeover below
            // pairs them with deleted rooms.
            this.newRooms.Clear();

            WallSegmentList segmentList = new WallSegmentList();
            WallSegmentList wallSegments2 = new WallSegmentList();

            for (int i = 0; i < wall.WallSides[(int)WallFaceLocation.Right].Segments.Count; i++)
            {
                Poly2 outerContour = new Poly2();

                if (ContourFormedFromWall(wall, i, WallFaceLocation.Right, outerContour, segmentList) == true)
                {
                    // The rooms on the ring go to the deleted lists, at the front when
                    // clearDeletedRooms is set, so the new room can take over their data; the
                    // ring's references are cleared before the room is built.
                    DeleteRoomsOfSegments(segmentList, clearDeletedRooms);

                    foreach (WallSegment segment in segmentList)
                    {
                        segment.Reference = null;
                    }

                    if (CreateOneRoom(outerContour, segmentList) != null)
                    {
                        foreach (WallSegment segment in segmentList)
                        {
                            // Only right or left faces of walls without a parent count as
                            // affected; each wall is added once.
                            if (segment.WallSide.Location != WallFaceLocation.Front && segment.WallSide.Location != WallFaceLocation.Rear && !affectedWalls.Contains(segment.WallSide.Owner) && segment.WallSide.Owner.Parent == null)
                            {
                                affectedWalls.Add(segment.WallSide.Owner);
                            }
                        }
                    }
                }
            }

            for (int i = 0; i < wall.WallSides[(int)WallFaceLocation.Left].Segments.Count; i++)
            {
                Poly2 outerContour = new Poly2();

                if (ContourFormedFromWall(wall, i, WallFaceLocation.Left, outerContour, wallSegments2) == true)
                {
                    DeleteRoomsOfSegments(wallSegments2, clearDeletedRooms);

                    foreach (WallSegment segment in wallSegments2)
                    {
                        segment.Reference = null;
                    }

                    if (CreateOneRoom(outerContour, wallSegments2) != null)
                    {
                        foreach (WallSegment segment in wallSegments2)
                        {
                            if (segment.WallSide.Location != WallFaceLocation.Front && segment.WallSide.Location != WallFaceLocation.Rear && !affectedWalls.Contains(segment.WallSide.Owner) && segment.WallSide.Owner.Parent == null)
                            {
                                affectedWalls.Add(segment.WallSide.Owner);
                            }
                        }
                    }
                }
            }

            // The takeover and the reference assignment run only when a room was created.
            if (this.newRooms.Count > 0)
            {
                TransferDeletedRoomData();
                AssignSegmentReferences();
            }

            this.newRooms.Clear();

            // Without clearDeletedRooms the remaining deleted rooms and texts stay queued for a
            // later rebuild.
            if (clearDeletedRooms)
            {
                this.deletedRooms.Clear();
                this.deletedRoomTexts.Clear();
            }
        }

        public void AddNewWall(BaseWall wall, BaseObjectCollList affectedWalls)
        {
            AddNewWall(wall, affectedWalls, true);
        }

        /// <summary>
        /// Returns the first automatic ceiling on this storey, or null when there is no environment
        /// or no automatic ceiling; ceilings not marked automatic are skipped.
        /// </summary>
        public BaseCeiling GetCeiling()
        {
            BEnvironment environment = AECManager.GetEnvironment(this.Document);

            if (environment == null)
            {
                return null;
            }

            BaseObjectCollList baseObjects = environment.GetObjects(ObjectSearchScope.GivenObject, this, typeof(BaseCeiling));

            for (int i = 0; i < baseObjects.Count; i++)
            {
                BaseCeiling ceiling = (BaseCeiling)baseObjects[i];
                if (ceiling.Automatic == true)
                {
                    return ceiling;
                }
            }

            return null;
        }

        /// <summary>
        /// Removes the rooms bounded by a wall that is being deleted. For a wall that is not a room
        /// wall and not completely inside, rooms are found through the midpoints of its right and
        /// left segments and through the segment list kept in its Tag, and they are deleted. For a
        /// room wall, the rooms along its segment rings are deleted and the neighbouring wall sides
        /// that still bound a room are returned, so BuildRoomsFromWallSides can rebuild rooms from
        /// them. Other cases return null.
        /// </summary>
        public ArrayList DeleteWall(BaseWall wall, bool wallSideOrder)
        {
            if (wall == null)
            {
                throw new BaseArgumentNullException("wall");
            }

            if (wall.IsDormerWall)
            {
                return null;
            }

            if (wall.IsRoomWall() == false)
            {
                if (wall.IsCompletelyInside() == true)
                {
                    return null;
                }
                else
                {
                    RoomList foundRooms = new RoomList();

                    for (int side = 0; side < 4; side += 2)
                    {
                        foreach (WallSegment wallSegment in wall.WallSides[side].Segments)
                        {
                            Vector2 pos = wallSegment.p1.MidPoint(wallSegment.p2);
                            foreach (BRoom room in this.rooms)
                            {
                                // Layers that ignore other layers keep their walls and rooms
                                // apart: a room on another layer is skipped when either layer has
                                // the flag.
                                if (((wall.Foil != null) && (wall.Foil.IgnoreOtherFoils == true || room.Foil.IgnoreOtherFoils == true)) && (room.Foil != wall.Foil))
                                {
                                    continue;
                                }

                                // The point check counts the border as inside, so a room that only
                                // touches the wall's segment is found too.
                                if (room.Contour.IsPointInside(pos, true, true) && (foundRooms.Contains(room) == false))
                                {
                                    foundRooms.Add(room);
                                }
                            }
                        }
                    }

                    WallSegmentList wallSegments = wall.Tag as WallSegmentList;
                    if (wallSegments != null)
                    {
                        foreach (WallSegment wallSegment in wallSegments)
                        {
                            BRoom room = wallSegment.Reference as BRoom;
                            if ((room != null) && (foundRooms.Contains(room) == false))
                            {
                                foundRooms.Add(room);
                            }
                        }
                    }

                    // The deleted lists are reset so that only these rooms are queued for
                    // takeover.
                    deletedRooms.Clear();
                    deletedRoomTexts.Clear();

                    DeleteRooms(foundRooms);
                }
            }
            else
            {
                ArrayList wallSides = new ArrayList();

                for (int side = 0; side < 4; side += 2)
                {
                    foreach (WallSegment wallSegment in wall.WallSides[side].Segments)
                    {
                        WallSegment previous = wallSegment.Previous;
                        // Sides of other walls next to this wall that still bound a room are
                        // collected, each once.
                        if (previous != null && previous.WallSide.Owner != wall && previous.Reference != null && (wallSides.Contains(previous.WallSide) == false))
                        {
                            wallSides.Add(previous.WallSide);
                        }

                        WallSegment next = wallSegment.Next;
                        if (next != null && next.WallSide.Owner != wall && next.Reference != null && (wallSides.Contains(next.WallSide) == false))
                        {
                            wallSides.Add(next.WallSide);
                        }
                    }
                }

                // All segments of the rooms this wall bounds are gathered before their rooms go,
                // then their references are cleared.
                WallSegmentList wallSegments = BStory.CollectRoomSegments(wall);
                deletedRooms.Clear();
                deletedRoomTexts.Clear();
                DeleteRoomsOfSegments(wallSegments, wallSides, wallSideOrder);

                foreach (WallSegment wallSegment in wallSegments)
                {
                    wallSegment.Reference = null;
                }

                return wallSides;
            }

            return null;
        }

        public ArrayList DeleteWall(BaseWall wall)
        {
            return DeleteWall(wall, true);
        }

        /// <summary>
        /// Rebuilds rooms along the given wall sides. Each segment starts a ring trace. A closed
        /// ring that matches an existing room relinks its segments to that room; a ring with no
        /// room replaces the rooms lying inside it with a new room. Afterwards duplicates, rooms no
        /// wall references and rooms a new room overlaps are deleted, new rooms take over the
        /// deleted rooms' data, and segment references are reassigned.
        /// </summary>
        public void BuildRoomsFromWallSides(BaseWall wall, ArrayList wallSides, bool wallChanged, bool clearDeletedRooms)
        {
            if (wallSides == null || wallSides.Count == 0)
            {
                return;
            }

            WallSegmentList wallSegments = new WallSegmentList();
            this.newRooms.Clear();

            RoomList foundRooms = new RoomList();

            foreach (WallSide wallSide in wallSides)
            {
                for (int i = 0; i < wallSide.Segments.Count; i++)
                {
                    WallSegment wallSegment = wallSide.Segments[i];
                    Poly2 contour = new Poly2();

                    if (RoomContourFormed(wallSegment, wallSegments, contour) == true)
                    {
                        // The match is by points regardless of winding, on the changed wall's
                        // layer.
                        BRoom room = RoomFromContour(contour, wall.Foil as BFoilAEC);
                        if (room == null)
                        {
                            RoomList deleteRooms = new RoomList();
                            foreach (BRoom rm in this.rooms)
                            {
                                if ((wall.Foil != null) && (rm.Foil.IgnoreOtherFoils == true || wall.Foil.IgnoreOtherFoils == true) && (rm.Foil != wall.Foil))
                                {
                                    continue;
                                }

                                bool shouldBeDeleted = true;
                                // A room is swallowed when every corner lies inside or on the new
                                // ring, e.g. a small room within the traced rectangle; one corner
                                // outside keeps it.
                                foreach (Vector2 pnt in rm.Contour.Points)
                                {
                                    if (!contour.IsPointInside(pnt, true, true))
                                    {
                                        shouldBeDeleted = false;
                                    }
                                }

                                if (shouldBeDeleted)
                                {
                                    deleteRooms.Add(rm);
                                }
                            }

                            foreach (BRoom rm in deleteRooms)
                            {
                                deletedRooms.Add(rm);
                                BRoomText s = rm.FindChildText();
                                deletedRoomTexts.Add(s);
                                RemoveRoom(rm);
                            }

                            room = CreateOneRoom(contour, wallSegments);
                        }
                        else if (foundRooms.Contains(room) == true)
                        {
                            contour.Winding = room.Contour.Winding;
                            if (!room.Contour.AllPointsEqual(contour, true))
                            {
                                RoomList deleteRooms = new RoomList();
                                foreach (BRoom rm in this.rooms)
                                {
                                    bool shouldBeDeleted = true;
                                    foreach (Vector2 pnt in rm.Contour.Points)
                                    {
                                        if (!contour.IsPointInside(pnt, true, true))
                                        {
                                            shouldBeDeleted = false;
                                        }
                                    }

                                    if (shouldBeDeleted)
                                    {
                                        deleteRooms.Add(rm);
                                    }
                                }

                                foreach (BRoom rm in deleteRooms)
                                {
                                    deletedRooms.Add(rm);
                                    BRoomText s = rm.FindChildText();
                                    deletedRoomTexts.Add(s);
                                    RemoveRoom(rm);
                                }

                                room = CreateOneRoom(contour, wallSegments);
                            }
                        }
                        else
                        {
                            // First time this room is found in this pass: the ring's segments are
                            // pointed at it.
                            foundRooms.Add(room);
                            foreach (WallSegment segment in wallSegments)
                            {
                                segment.Reference = room;
                            }
                        }
                    }
                    else if (wallSegment.Reference != null)
                    {
                        if (!rooms.Contains(wallSegment.Reference as BRoom))
                        {
                            wallSegments = BStory.CollectRoomSegments(wallSegment.WallSide.Owner);
                            ClearSegmentRooms(wallSegments);
                        }
                    }
                }
            }

            // When a changed wall deleted as many rooms as it created and each deleted room's
            // contour is found among the new rooms, newRooms is reordered to the deleted rooms'
            // order, so the takeover below pairs each new room with its old one.
            if (wallChanged && deletedRooms.Count == this.newRooms.Count)
            {
                RoomList differentRooms = new RoomList();
                for (int i = 0; i < deletedRooms.Count; i++)
                {
                    foreach (BRoom room in newRooms)
                    {
                        if (deletedRooms[i].Contour.AllPointsEqual(room.Contour, true))
                        {
                            differentRooms.Add(room);
                            break;
                        }
                    }
                }

                if (differentRooms.Count == newRooms.Count)
                {
                    newRooms.Clear();
                    newRooms.AddRange(differentRooms);
                }
            }

            // These passes put duplicates, unreferenced rooms and rooms overlapping a new room
            // into the deleted lists before the takeover, so their data can still pass to new
            // rooms.
            RemoveUnreferencedRooms();
            RemoveDuplicateRooms();
            RemoveIntersectingRooms();
            TransferDeletedRoomData();
            AssignSegmentReferences();

            // Deleted rooms are kept when nothing was created, so a later rebuild can still hand
            // their data on.
            if (this.newRooms.Count > 0 & clearDeletedRooms)
            {
                deletedRooms.Clear();
                deletedRoomTexts.Clear();
            }

            this.newRooms.Clear();
        }

        public void BuildRoomsFromWallSides(BaseWall wall, ArrayList wallSides, bool wallChanged)
        {
            BuildRoomsFromWallSides(wall, wallSides, wallChanged, true);
        }

        /// <summary>
        /// Rebuilds rooms from both side faces of the walls in the list, head first, keeping
        /// deleted rooms queued between walls. The head wall is dropped when it is null or brj() is
        /// false. Otherwise it stays and is rebuilt again on the next pass, so the 100-pass cap
        /// ends the loop if brj() stays true.
        /// </summary>
        public void BuildMissingRooms(BaseWallList wallsToCheck)
        {
            if (wallsToCheck == null || wallsToCheck.Count == 0)
            {
                return;
            }

            ArrayList wallSides = new ArrayList(2);
            int numBuildTries = 0;

            while (wallsToCheck.Count > 0 && numBuildTries < 100)
            {
                numBuildTries++;

                BaseWall wall = wallsToCheck[0];
                if (wall == null || wall.brj() == false)
                {
                    wallsToCheck.RemoveAt(0);
                }
                else
                {
                    wallSides.Clear();
                    wallSides.Add(wall.WallSides[0]);
                    wallSides.Add(wall.WallSides[2]);

                    BuildRoomsFromWallSides(wall, wallSides, true, false);
                }
            }
        }

        /// <summary>
        /// Builds a room from a closed contour and its segments. The first queued deleted text is
        /// re-parented to it; a null entry gets a new default text instead. The floor is created
        /// and inserted on the current layer, the room and its text are registered and inserted
        /// without undo entries, and the layouts of the bounding walls are refreshed. An open
        /// contour throws.
        /// </summary>
        public BRoom CreateOneRoom(Poly2 contour, WallSegmentList segmentList)
        {
            if (contour == null)
            {
                throw new BaseArgumentNullException("contour");
            }

            if (segmentList == null)
            {
                throw new BaseArgumentNullException("segmentList");
            }

            if (!contour.Closed)
            {
                throw new BaseException("Tried to build a room with a non closed contour.");
            }
            
            BRoom bRoom = new BRoom(Document, this, contour, segmentList);

            BRoomText roomText;
            if (deletedRoomTexts != null && deletedRoomTexts.Count > 0)
            {
                roomText = (BRoomText)deletedRoomTexts[0];
                if (roomText != null)
                {
                    roomText.Parent = bRoom;
                }
                else
                {
                    roomText = new BRoomText(Document, bRoom, Application.ActiveView, BRoom.DefaultTextProperties);
                }

                deletedRoomTexts.RemoveAt(0);
            }
            else
            {
                roomText = new BRoomText(Document, bRoom, Application.ActiveView, BRoom.DefaultTextProperties);
            }

            bRoom.CreateFloor(this.currentFoil, false, segmentList);
            Document.Insert(bRoom.Floor, this.currentFoil, Document.UndoMode.IgnoreUndo);

            AddRoom(bRoom, this.CurrentFoil, Document.UndoMode.IgnoreUndo);
            // A reused text that already sits on a layer is not inserted again.
            if (roomText.Foil == null) Document.Insert(roomText, this.CurrentFoil, Document.UndoMode.IgnoreUndo);
            // the room's text is edited with the room, as its floor slab is
            bRoom.SetTextFellow(roomText);

            UpdateWallLayouts(bRoom, segmentList);
            return bRoom;
        }

        /// <summary>
        /// Registers a room as part of this storey and of the current rebuild pass, reserves its
        /// number if it is new, and inserts it on the given layer.
        /// </summary>
        public void AddRoom(BRoom room, BFoil foil, Document.UndoMode undoMode)
        {
            if (room == null)
            {
                throw new BaseArgumentNullException("room");
            }

            rooms.Add(room);
            newRooms.Add(room);

            if (roomNumbers.Contains(room.Number) == false)
            {
                roomNumbers.Add(room.Number);
            }

            Document.Insert(room, foil, undoMode);
        }

        /// <summary>
        /// Attaches a traced ring to the room with the same contour on the layer of the first
        /// segment's wall, creating a room if none matches, then assigns the segments and refreshes
        /// the wall layouts. segmentList must not be empty. Returns whether a room was found or
        /// made.
        /// </summary>
        public bool AssignToRoom(Poly2 contour, WallSegmentList segmentList)
        {
            if (contour == null)
            {
                throw new BaseArgumentNullException("contour");
            }

            if (segmentList == null)
            {
                throw new BaseArgumentNullException("segmentList");
            }

            if (!contour.Closed)
            {
                throw new BaseException("Tried to build a room with a non closed contour.");
            }

            BRoom room = RoomFromContour(contour, segmentList[0].WallSide.Owner.Foil as BFoilAEC);
            if (room == null)
            {
                room = CreateOneRoom(contour, segmentList);
            }

            if (room != null)
            {
                room.AssignWallSegments(segmentList);

                UpdateWallLayouts(room, segmentList);

                BaseObjectCollList affectedWalls = new BaseObjectCollList();

                for (int j = 0; j < segmentList.Count; j++)
                {
                    WallSegment segment = segmentList[j];
                    if (affectedWalls.Contains(segment.WallSide.Owner) == false)
                    {
                        affectedWalls.Add(segment.WallSide.Owner);
                    }
                }
            }

            return room != null;
        }

        /// <summary>
        /// Restores the Next and Previous links between wall segments on a layer, and the walls'
        /// intersection records, by chaining each segment to one that starts where it ends. E.g. A
        /// from (0,0) to (4,0) is followed by B from (4,0) to (4,3). Room segments are chained room
        /// by room; then the segments without a room are chained until none remain or a chain
        /// cannot start.
        /// </summary>
        public void SetDependencies(BFoil foil)
        {
            foreach (BRoom room in this.Rooms)
            {
                WallSegmentList wallSegments = room.GetWallSegments(foil);

                if (wallSegments.Count == 0)
                {
                    continue;
                }

                WallSegment segment = wallSegments[0];
                WallSegment startSegment = segment;
                WallSegment compatibleSegment = FindConnectingSegment(segment, wallSegments);

                if (compatibleSegment != null)
                {
                    // Connected segments leave the pool so they are not chained twice; the start
                    // segment stays in it, so the chain can close back on it.
                    wallSegments.Remove(compatibleSegment);
                }

                while (compatibleSegment != null && compatibleSegment != startSegment)
                {
                    segment.Next = compatibleSegment;
                    compatibleSegment.Previous = segment;
                    BStory.ConnectWalls(segment, compatibleSegment);

                    segment = compatibleSegment;
                    compatibleSegment = FindConnectingSegment(segment, wallSegments);
                    if (compatibleSegment != null)
                    {
                        wallSegments.Remove(compatibleSegment);
                    }
                }

                // Connects the last segment back to the start; after an open chain
                // compatibleSegment is null and ConnectWalls does nothing.
                BStory.ConnectWalls(segment, compatibleSegment);
            }

            WallSegmentList wallSegments1 = CollectUnreferencedSegments(foil);

            if (wallSegments1.Count == 0)
            {
                return;
            }

            do
            {
                WallSegment segment = wallSegments1[0];
                WallSegment startSegment = segment;
                WallSegment compatibleSegment = FindConnectingSegment(segment, wallSegments1);

                if (compatibleSegment != null)
                {
                    wallSegments1.Remove(compatibleSegment);
                }

                // A chain that cannot start ends the whole pass.
                if (compatibleSegment == null)
                {
                    return;
                }

                while (compatibleSegment != null && compatibleSegment != startSegment)
                {
                    segment.Next = compatibleSegment;
                    compatibleSegment.Previous = segment;
                    BStory.ConnectWalls(segment, compatibleSegment);

                    segment = compatibleSegment;
                    compatibleSegment = FindConnectingSegment(segment, wallSegments1);
                    if (compatibleSegment != null)
                    {
                        wallSegments1.Remove(compatibleSegment);
                    }
                }

                BStory.ConnectWalls(segment, compatibleSegment);
            } while (wallSegments1.Count > 0);
        }

        #region Own stuff
        /// <summary>
        /// Works out how far the storey moves and grows under new properties and stores it for the
        /// later AdjustLevel and AdjustHeight calls. E.g. level 3.0 to 3.5 and height 2.8 to 3.0
        /// give offsets 0.5 and 0.2. Without a change it succeeds at once; otherwise the building
        /// relocates the neighbouring storeys, with c passed on, and its answer is returned.
        /// </summary>
        private bool ApplyStoryProperties(StoryProperties b, bool c)
        {
            levelOffset = b.Level - Level;
            heightOffset = b.Height - Height;
            if (Util.NearZero(levelOffset) && Util.NearZero(heightOffset))
            {
                return true;
            }

            bool dis = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
            try
            {
                return this.Building.RelocateAdjacentStories(this, levelOffset, heightOffset, c);
            }
            finally
            {
                if (dis)
                {
                    Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Creates a plan-view AEC layer whose working plane sits at the storey level, inserts it
        /// without undo and makes it current.
        /// </summary>
        private void CreateDefaultFoil()
        {
            WorkingPlane wp = new WorkingPlane(ResourceHelper.GetString("strFoilPlanView"));
            wp.PlanePoint.z = this.Level;
            BFoilAEC foil = new BFoilAEC(this.Document, this, ResourceHelper.GetString("strFoilPlanView"), wp);

            Document.Insert(foil, null, Document.UndoMode.IgnoreUndo);

            AddFoil(foil);
        }

        /// <summary>
        /// Takes the layers out of the document but keeps them in the storey's list, so
        /// InsertAllFoils can put the same layers back.
        /// </summary>
        private void RemoveAllFoils(Document.UndoMode undoMode)
        {
            foreach (BaseObject foil in this.foils.BaseObjectList)
            {
                BFoil bfoil = foil as BFoil;
                if (bfoil != null)
                {
                    Document.Remove(bfoil, undoMode);
                }
            }
        }

        /// <summary>
        /// Creates a new automatic ceiling from ceilingContour on the current layer. Ceiling and
        /// layout properties come from the application's base properties, or from defaults when
        /// none exist, and get default materials if they have none. The thickness is set to the
        /// storey's ceiling preset.
        /// </summary>
        private void CreateCeiling()
        {
            if (ceilingContour == null)
            {
                return;
            }
             
            BaseCeilingProperties bcp = Application.BaseProps.FindBaseProperties(typeof(BaseCeiling), 0, typeof(BaseCeilingProperties)) as BaseCeilingProperties;
            if (bcp == null)
            {
                bcp = new BaseCeilingProperties(true);
                bcp.ReadDefaults(new CyDialogDefaultsEventArgs(bcp, false));
            }

            if (bcp.Materials.Count == 0)
            {
                bcp.CreateDefaultMaterials();
            }

            bcp.Thickness = Props.CeilingHeightPreset;

            BaseLayoutProperties blp = Application.BaseProps.FindBaseProperties(typeof(BaseCeiling), 0, typeof(BaseLayoutProperties)) as BaseLayoutProperties;
            if (blp == null)
            {
                blp = new BaseLayoutProperties(typeof(BaseCeiling), 0, true);
                blp.ReadDefaults(new CyDialogDefaultsEventArgs(blp, false));
            }

            if (blp.Materials.Count == 0)
            {
                blp.CreateDefaultMaterials();
            }

            BasePropertiesCollList propsList = new BasePropertiesCollList();
            propsList.Add(bcp);
            propsList.Add(blp);

            BaseCeiling ceiling = new BaseCeiling(this.Document, this.currentFoil, ceilingContour, this, propsList);
            Document.Insert(ceiling, this.currentFoil, Document.UndoMode.IgnoreUndo);
        }

        /// <summary>
        /// Keeps one automatic ceiling for each outer outline. With automatic ceilings switched
        /// off, they are removed. Otherwise the existing automatic ceilings are reused in order for
        /// the outlines, new ones are created when they run out, and leftovers are removed.
        /// </summary>
        private void RebuildCeiling(WallSegmentList segmentList, bool reactive)
        {
            BaseCeiling ceiling = GetCeiling();
            if (Props.AutomaticCeiling == false)
            {
                // GetCeiling finds the next automatic ceiling after each removal, so the loop
                // clears them one by one.
                while (ceiling != null)
                {
                    Document.Remove(ceiling, Document.UndoMode.IgnoreUndo);
                    ceiling = GetCeiling();
                }

                return;
            }

            // One ceiling over each outline of the storey's walls (two buildings apart on the storey have two).
            BaseObjectCollList automatic = AECManager.GetEnvironment(this.Document).GetObjects(ObjectSearchScope.GivenObject, this, typeof(BaseCeiling));
            automatic = new BaseObjectCollList(automatic.Cast<BaseCeiling>().Where(c => c.Automatic).ToArray());
            BaseObjectCollList handledWalls = new BaseObjectCollList();
            for (Poly2 outline = GetOutlineContour(handledWalls); outline != null; outline = GetOutlineContour(handledWalls))
            {
                BuildCeilingContour(outline);

                // An outline that yields no usable ceiling contour is skipped and takes up no
                // existing ceiling.
                if (ceilingContour == null || ceilingContour.PointCount <= 2)
                {
                    continue;
                }

                ceiling = automatic.Count > 0 ? (BaseCeiling)automatic[0] : null;
                if (ceiling == null)
                {
                    CreateCeiling();
                }
                else
                {
                    automatic.Remove(ceiling);
                    // A reused ceiling takes the new contour in its local frame: the contour is
                    // shifted by minus the ceiling's x and y translation, and the ceiling is
                    // placed at storey level plus its own level, e.g. 3.0 + 2.6 = 5.6.
                    ceiling.Contour.CopyValuesFrom(this.ceilingContour);
                    Vector3 trnsAfter = ceiling.Transformation.ExtractTranslate();
                    trnsAfter.z = this.Level + ceiling.CeilingProps.Level;
                    ceiling.Contour.Translate(-trnsAfter.x, -trnsAfter.y);
                    ceiling.Transformation.MoveTo(trnsAfter);
                    ceiling.ConstructSolidGeometry();
                    AECManager.ChangeElement(ceiling, reactive);
                }
            }

            // the ceilings of outlines that are gone
            foreach (BaseCeiling gone in automatic)
            {
                Document.Remove(gone, Document.UndoMode.IgnoreUndo);
            }
        }

        /// <summary>
        /// Resets the room reference of every segment of every wall on the storey, then points each
        /// to the first room whose contour has both segment end points among its points, skipping
        /// rooms kept apart by layer isolation.
        /// </summary>
        private void AssignSegmentReferences()
        {
            BaseObjectCollList walls = AECManager.GetEnvironment(this.Document).GetObjects(ObjectSearchScope.GivenObject, this, typeof(BaseWall));
            if (walls.Count == 0)
            {
                return;
            }

            foreach (BaseWall wall in walls)
            {
                for (int side = 0; side < 4; side++)
                {
                    foreach (WallSegment wallSegment in wall.WallSides[side].Segments)
                    {
                        wallSegment.Reference = null;
                        foreach (BRoom room in rooms)
                        {
                            if (room.Contour.IsPointOfPoly(wallSegment.p1, true) && room.Contour.IsPointOfPoly(wallSegment.p2, true))
                            {
                                if ((wall.Foil.IgnoreOtherFoils == true || room.Foil.IgnoreOtherFoils == true) && (room.Foil != wall.Foil))
                                {
                                    continue;
                                }

                                wallSegment.Reference = room;
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Deletes rooms that no wall references and that were not created in this pass. Walls are
        /// read on the first room's layer and on each room layer that ignores other layers. Rooms
        /// those walls reference, and then the new rooms, are struck from a copy of the list, and
        /// whatever remains is deleted.
        /// </summary>
        private void RemoveUnreferencedRooms()
        {
            if (rooms.Count == 0 || rooms[0].Foil == null)
            {
                return;
            }

            RoomList roomListClone = new RoomList(rooms);
            BaseObjectCollList ignoreOtherFoils = new BaseObjectCollList();
            ignoreOtherFoils.Add(rooms[0].Foil);
            foreach (BRoom room in roomListClone)
            {
                if (room.Foil.IgnoreOtherFoils && !ignoreOtherFoils.Contains(room.Foil))
                {
                    ignoreOtherFoils.Add(room.Foil);
                }
            }

            foreach (BaseObject baseObject in ignoreOtherFoils)
            {
                BFoil foil = baseObject as BFoil;
                if (foil != null)
                {
                    foreach (BaseObject obj in foil.BaseObjectList)
                    {
                        BaseWall wall = obj as BaseWall;
                        if (wall != null)
                        {
                            foreach (BRoom room in wall.GetRoomReferences())
                            {
                                roomListClone.Remove(room);

                                if (roomListClone.Count == 0)
                                {
                                    break;
                                }
                            }

                            if (roomListClone.Count == 0)
                            {
                                break;
                            }
                        }
                    }
                }
            }

            // If only new rooms are left unreferenced, the method returns before deleting
            // anything.
            if (roomListClone.Count > 0)
            {
                foreach (BRoom room in newRooms) 
                {
                    roomListClone.Remove(room);
                    if (roomListClone.Count == 0)
                    {
                        return;
                    }
                }

                DeleteRooms(roomListClone);
            }
        }

        /// <summary>
        /// Deletes rooms whose contour has the same points as an earlier room in the list, keeping
        /// the earlier one: with A, B, C where C repeats A, C is deleted.
        /// </summary>
        private void RemoveDuplicateRooms()
        {
            if (rooms.Count == 0)
            {
                return;
            }

            RoomList foundRooms = null;
            foreach (BRoom room1 in rooms)
            {
                if (foundRooms != null && foundRooms.Contains(room1))
                {
                    continue;
                }

                foreach (BRoom room2 in this.rooms)
                {
                    if ((room1 == room2) || (foundRooms != null && foundRooms.Contains(room2)))
                    {
                        continue;
                    }

                    if (room1.Contour.AllPointsEqual(room2.Contour, true))
                    {
                        if (foundRooms == null)
                        {
                            foundRooms = new RoomList(4);
                        }

                        foundRooms.Add(room2);
                        break;
                    }
                }
            }

            if (foundRooms != null)
            {
                DeleteRooms(foundRooms);
            }
        }

        /// <summary>
        /// For each new room, deletes the first older room that it overlaps, skipping rooms kept
        /// apart by layer isolation. A cheap bounding-box test runs before the exact contour test.
        /// </summary>
        private void RemoveIntersectingRooms()
        {
            if (newRooms.Count == 0)
            {
                return;
            }

            RoomList foundRooms = null;
            foreach (BRoom newRoom in this.newRooms)
            {
                BBox2 bBox = newRoom.Contour.GetBBox();

                foreach (BRoom room in this.rooms)
                {
                    if ((room == newRoom) || (this.newRooms.Contains(room)))
                    {
                        continue;
                    }

                    if ((foundRooms != null && foundRooms.Contains(room)))
                    {
                        continue;
                    }

                    if ((newRoom.Foil.IgnoreOtherFoils == true || room.IgnoreOtherFoils == true) && (room.Foil != newRoom.Foil))
                    {
                        continue;
                    }

                    if (bBox.Intersect(room.Contour.GetBBox()) == false)
                    {
                        continue;
                    }

                    if (newRoom.Contour.IsIntersecting(room.Contour) == false)
                    {
                        continue;
                    }

                    if (foundRooms == null)
                    {
                        foundRooms = new RoomList(4);
                    }

                    if (foundRooms.Contains(room))
                    {
                        break;
                    }

                    foundRooms.Add(room);

                    break;
                }
            }

            if (foundRooms != null)
            {
                DeleteRooms(foundRooms);
            }
        }

        /// <summary>
        /// Queues each room and its text in the deleted lists and then removes the room; the text
        /// is looked up first, while the room is still in place.
        /// </summary>
        private void DeleteRooms(RoomList foundRooms)
        {
            foreach (BRoom room in foundRooms)
            {
                BRoomText roomText = room.FindChildText();
                deletedRoomTexts.Add(roomText);
                deletedRooms.Add(room);
                RemoveRoom(room);
            }
        }

        /// <summary>
        /// Deletes the rooms that the segments in segmentList reference and queues them for
        /// takeover. With wallSideOrder, segments are visited in the order of wallSides and layer
        /// isolation is respected; otherwise they are visited in segmentList order. A room named by
        /// several segments is deleted once, because RemoveRoom takes it out of rooms and the
        /// Contains check then fails.
        /// </summary>
        private void DeleteRoomsOfSegments(WallSegmentList segmentList, ArrayList wallSides, bool wallSideOrder)
        {
            if (segmentList == null)
            {
                throw new BaseArgumentNullException("segmentList");
            }

            if (wallSides == null)
            {
                throw new BaseArgumentNullException("wallSides");
            }

            if (wallSideOrder)
            {
                foreach (WallSide wallSide in wallSides)
                {
                    foreach (WallSegment wallSegment in wallSide.Segments)
                    {
                        if (segmentList.Contains(wallSegment) && wallSegment.Reference != null && rooms.Contains((BRoom)wallSegment.Reference))
                        {
                            BRoom roomToCheck = wallSegment.Reference as BRoom;
                            if (roomToCheck != null)
                            {
                                if (roomToCheck.Foil != wallSide.Owner.Foil && (roomToCheck.Foil.IgnoreOtherFoils == true || wallSide.Owner.Foil.IgnoreOtherFoils == true))
                                {
                                    continue;
                                }

                                BRoomText roomText = roomToCheck.FindChildText();

                                deletedRoomTexts.Add(roomText);
                                deletedRooms.Add(roomToCheck);
                                RemoveRoom(roomToCheck);
                            }
                        }
                    }
                }
            }
            else
            {
                foreach (WallSegment wallSegment in segmentList)
                {
                    if (wallSegment.Reference != null && this.rooms.Contains((BRoom)wallSegment.Reference))
                    {
                        BRoom roomToCheck = wallSegment.Reference as BRoom;
                        if (roomToCheck != null)
                        {
                            BRoomText roomText = roomToCheck.FindChildText();

                            deletedRoomTexts.Add(roomText);
                            deletedRooms.Add(roomToCheck);
                            RemoveRoom(roomToCheck);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same deletion in segmentList order without layer checks. With insertAtBeg the rooms and
        /// texts go to the front of the deleted lists, so CreateOneRoom reuses these texts first.
        /// </summary>
        private void DeleteRoomsOfSegments(WallSegmentList segmentList, bool insertAtBeg)
        {
            if (segmentList == null)
            {
                throw new BaseArgumentNullException("segmentList");
            }

            foreach (WallSegment wallSegment in segmentList)
            {
                if (wallSegment.Reference != null && this.rooms.Contains((BRoom)wallSegment.Reference))
                {
                    BRoom roomToCheck = wallSegment.Reference as BRoom;
                    if (roomToCheck != null)
                    {
                        BRoomText roomText = roomToCheck.FindChildText();

                        if (insertAtBeg == true)
                        {
                            deletedRoomTexts.Insert(0, roomText);
                            deletedRooms.Insert(0, roomToCheck);
                        }
                        else
                        {
                            deletedRoomTexts.Add(roomText);
                            deletedRooms.Add(roomToCheck);
                        }

                        RemoveRoom(roomToCheck);
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the rooms the segments reference and clears the references. The deleted lists
        /// are emptied first, so rooms queued earlier are dropped; the automatic ceiling is rebuilt
        /// after each deletion.
        /// </summary>
        private void ClearSegmentRooms(WallSegmentList segmentList)
        {
            if (segmentList == null)
            {
                throw new BaseArgumentNullException("segmentList");
            }

            deletedRooms.Clear();
            deletedRoomTexts.Clear();

            foreach (WallSegment wallSegment in segmentList)
            {
                if (wallSegment.Reference == null)
                {
                    continue;
                }

                if (rooms.Contains((BRoom)wallSegment.Reference))
                {
                    BRoom roomToCheck = wallSegment.Reference as BRoom;

                    if (roomToCheck != null)
                    {
                        deletedRooms.Add(roomToCheck);
                        BRoomText roomText = roomToCheck.FindChildText();
                        deletedRoomTexts.Add(roomText);
                        RemoveRoom(roomToCheck);
                    }

                    RebuildCeiling(segmentList, false);
                }

                wallSegment.Reference = null;
            }
        }

        /// <summary>
        /// Runs only if two rooms share a dialog title. Rooms whose title starts, in its first five
        /// characters, with the singular room name and a space, and ends in a number, get that
        /// prefix plus the number stored at the same index in roomNumbers. E.g. a title ending in 7
        /// with roomNumbers[i] = 3 becomes the prefix plus 3. Titles whose tail is not a number are
        /// left alone.
        /// </summary>
        private void RenumberRoomNames()
        {
            bool flag = false;
            for (int i = 0; i < rooms.Count - 1; i++)
            {
                for (int j = i + 1; j < rooms.Count; j++)
                {
                    if (rooms[i].Props != null && rooms[i].DialogTitle.CompareTo(rooms[j].DialogTitle) == 0)
                    {
                        flag = true;
                        break;
                    }
                }

                if (flag)
                    break;
            }

            if (flag == false)
            {
                return;
            }

            for (int i = 0; i < rooms.Count; i++)
            {
                if (rooms[i].DialogTitle.Length < 5)
                {
                    continue;
                }

                string str = rooms[i].DialogTitle.Substring(0, 5);
                string roomSingularStr = ResourceHelper.GetString("strRoomSingular") + " ";
                if (str.CompareTo(roomSingularStr) == 0)
                {
                    string roomNumber = null;

                    if (rooms[i].DialogTitle.Length >= 6)
                    {
                        roomNumber = rooms[i].DialogTitle.Substring(5, rooms[i].DialogTitle.Length - 5);
                    }

                    if (roomNumber != null)
                    {
                        int num;
                        try
                        {
                            num = Convert.ToInt32(roomNumber);
                        }
                        catch (FormatException)
                        {
                            continue;
                        }

                        if (i < roomNumbers.Count && num != (int)roomNumbers[i])
                        {
                            rooms[i].Props.ObjectName = String.Format("{0}{1}", str, (int)roomNumbers[i]);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Picks the deleted room a new room should take over. One with the same contour points is
        /// returned at once; otherwise the one on whose contour most of the new room's corners lie.
        /// E.g. a four-corner room sharing two corners with A and three with B gets B; if none
        /// shares a corner, the first deleted room is returned.
        /// </summary>
        private BRoom FindMatchingDeletedRoom(BRoom room)
        {
            if (deletedRooms == null || deletedRooms.Count == 0)
            {
                return null;
            }

            int maxPoints = 0;
            int index = 0;

            for (int i = 0; i < deletedRooms.Count; i++)
            {
                BRoom r = deletedRooms[i];
                if (r != null)
                {
                    if (room.Contour.AllPointsEqual(r.Contour, true))
                    {
                        return r;
                    }

                    int countPoints = 0;

                    foreach (Vector2 pos in room.Contour.Points)
                    {
                        if (r.Contour.IsPointOfPoly(pos, true))
                            countPoints++;
                    }

                    if (countPoints > maxPoints)
                    {
                        maxPoints = countPoints;
                        index = i;
                    }
                }
            }

            return deletedRooms[index];
        }

        /// <summary>
        /// Lets each new room take over a deleted room: the match from FindMatchingDeletedRoom,
        /// else the one at the same index or the first. Floor properties and cladding are copied,
        /// TakeOverFrom passes the rest, and the used deleted room leaves the list. Room names are
        /// renumbered afterwards; errors are logged, and views are re-enabled in finally.
        /// </summary>
        private void TransferDeletedRoomData()
        {
            if (deletedRooms == null || deletedRooms.Count == 0)
            {
                return;
            }

            bool dis = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);

            try
            {
                for (int i = 0; i < newRooms.Count; i++)
                {
                    if (deletedRooms.Count == 0)
                    {
                        break;
                    }

                    // The fallback index is the new room's own position, or 0 once the deleted
                    // list is shorter.
                    int index = (i < deletedRooms.Count) ? i : 0;
                    BRoom foundRoom = FindMatchingDeletedRoom(newRooms[i]);
                    if (foundRoom != null)
                    {
                        index = deletedRooms.IndexOf(foundRoom);
                    }
                    else
                    {
                        foundRoom = deletedRooms[index];
                    }

                    if (newRooms[i].Floor != null && foundRoom.Floor != null)
                    {
                        newRooms[i].Document.ViewManRemove(newRooms[i].Floor, false);
                        newRooms[i].Floor.AdoptPropertiesFrom(foundRoom.Floor);

                        if (newRooms[i].Cladding != null && foundRoom.Cladding != null)
                        {
                            newRooms[i].Document.ViewManRemove(newRooms[i].Cladding, false);
                            newRooms[i].Cladding.CopyCladdingFrom(foundRoom.Cladding);
                            newRooms[i].Cladding.ConstructSolidGeometry();
                            newRooms[i].Document.ViewManInsert(newRooms[i].Cladding, false);
                        }

                        newRooms[i].Document.ViewManInsert(newRooms[i].Floor, false);
                    }

                    newRooms[i].TakeOverFrom(foundRoom);
                    this.deletedRooms.RemoveAt(index);
                }

                RenumberRoomNames();
            }
            catch (Exception e1)
            {
                Logging.Log(this, e1);
            }
            finally
            {
                if (dis)
                {
                    Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Points the layout of each outer wall bounding the room away from the room: a room on the
        /// wall's right face puts the layout on the left face, and the reverse. Walls that are
        /// neither inner nor outer keep their location. Geometry is rebuilt only for walls with
        /// more than one layout layer; inner walls are left alone and each wall is handled once.
        /// </summary>
        private void UpdateWallLayouts(BRoom room, WallSegmentList segmentList)
        {
            BaseObjectCollList affectedWalls = new BaseObjectCollList();
            foreach (WallSegment segment in segmentList)
            {
                if (segment.Reference != room)
                {
                    continue;
                }
                
                BaseWall wall = segment.WallSide.Owner;
                if (affectedWalls.Contains(wall) || wall.IsInnerWall())
                {
                    continue;
                }

                if (wall.IsOuterWall())
                {
                    if (segment.WallSide.Location == WallFaceLocation.Right)
                    {
                        wall.LayoutLocation = WallFaceLocation.Left;
                    }
                    else if (segment.WallSide.Location == WallFaceLocation.Left)
                    {
                        wall.LayoutLocation = WallFaceLocation.Right;
                    }
                }

                affectedWalls.Add(wall);
            }

            bool dis = Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
            try
            {
                foreach (BaseWall wall in affectedWalls)
                {
                    if (wall.LayoutProps.Layers.Count > 1)
                    {
                        Document.ViewManRemove(wall, false);
                        wall.ConstructSolidGeometry();
                        Document.ViewManInsert(wall, false);
                    }
                }
            }
            finally
            {
                if (dis)
                {
                    Document.EnableAllViewMans(true);
                }
            }
        }

        /// <summary>
        /// Moves each edge of a ceiling contour by an offset taken from the wall it lies on. An
        /// edge matches the first wall segment that is parallel to it and overlaps it. The offset
        /// is minus the thickness when the bearing depth exceeds the thickness, else bearing depth
        /// minus thickness, and 0 for dividing walls: thickness 0.3 with bearing depth 0.2 gives
        /// -0.1, and with 0.5 gives -0.3. The offset contour is built only when every edge found a
        /// segment; otherwise the contour is returned unchanged.
        /// </summary>
        private Poly2 OffsetContourByWalls(Poly2 poly2)
        {
            if (poly2 == null || poly2.PointCount <= 2)
            {
                return null;
            }

            ArrayList dividedRoomWalls = new ArrayList();
            WallSegmentList outlineWallSegments = new WallSegmentList();

            BEnvironment environment = AECManager.GetEnvironment(this.Document);

            BaseObjectCollList walls = environment.GetObjects(ObjectSearchScope.GivenObject, this, typeof(BaseWall));
            BaseObjectCollList divideRoomWalls = environment.GetObjects(ObjectSearchScope.GivenObject, this, typeof(DivideRoomWall));
            walls.AddRange(divideRoomWalls);

            foreach (BaseObject baseObject in walls)
            {
                BaseWall wall = (BaseWall)baseObject;
                outlineWallSegments.AddRange(wall.WallSides[0].Segments);
                outlineWallSegments.AddRange(wall.WallSides[1].Segments);
                outlineWallSegments.AddRange(wall.WallSides[2].Segments);
                outlineWallSegments.AddRange(wall.WallSides[3].Segments);
            }

            for (int i = 0; i < poly2.PointCount; i++)
            {
                int j = i + 1;
                if (j >= poly2.PointCount)
                {
                    j = 0;
                }

                foreach (WallSegment segment in outlineWallSegments)
                {
                    Vector2 whiteSpaceDir = segment.p2.SubtractNormalized(segment.p1);
                    Vector2 polyEdgeDir = poly2.Points[j].SubtractNormalized(poly2.Points[i]);
                    double adjust = 0;

                    // Direction is compared both ways, so a face traced opposite to the contour
                    // edge still matches.
                    if (whiteSpaceDir.NearEqual(polyEdgeDir) || whiteSpaceDir.NearEqual(polyEdgeDir.Inverted()))
                    {
                        BaseWall owner = segment.WallSide.Owner;
                        if (owner as DivideRoomWall == null)
                        {
                            if (owner.Props.BearingDepth > owner.Thickness)
                            {
                                adjust = -owner.Thickness;
                            }
                            else
                            {
                                adjust = owner.Props.BearingDepth - owner.Thickness;
                            }
                        }

                        // The six tests accept an overlap in any arrangement: the segment within
                        // the edge, the edge within the segment, or the two sharing part of their
                        // length.
                        if (segment.p1.OnLineSegment(poly2.Points[i], poly2.Points[j], true) && segment.p2.OnLineSegment(poly2.Points[i], poly2.Points[j], true))
                        {
                            dividedRoomWalls.Add(adjust);
                            break;
                        }
                        else if (poly2.Points[i].OnLineSegment(segment.p1, segment.p2, true) && poly2.Points[j].OnLineSegment(segment.p1, segment.p2, true))
                        {
                            dividedRoomWalls.Add(adjust);
                            break;
                        }
                        else if (segment.p1.OnLineSegment(poly2.Points[i], poly2.Points[j], true) && (poly2.Points[i].OnLineSegment(segment.p1, segment.p2, true) || poly2.Points[j].OnLineSegment(segment.p1, segment.p2, true)))
                        {
                            dividedRoomWalls.Add(adjust);
                            break;
                        }
                        else if (segment.p2.OnLineSegment(poly2.Points[i], poly2.Points[j], true) && (poly2.Points[i].OnLineSegment(segment.p1, segment.p2, true) || poly2.Points[j].OnLineSegment(segment.p1, segment.p2, true)))
                        {
                            dividedRoomWalls.Add(adjust);
                            break;
                        }
                        else if (poly2.Points[i].OnLineSegment(segment.p1, segment.p2, true) && (segment.p1.OnLineSegment(poly2.Points[i], poly2.Points[j], true) || segment.p2.OnLineSegment(poly2.Points[i], poly2.Points[j], true)))
                        {
                            dividedRoomWalls.Add(adjust);
                            break;
                        }
                        else if (poly2.Points[j].OnLineSegment(segment.p1, segment.p2, true) && (segment.p1.OnLineSegment(poly2.Points[i], poly2.Points[j], true) || segment.p2.OnLineSegment(poly2.Points[i], poly2.Points[j], true)))
                        {
                            dividedRoomWalls.Add(adjust);
                            break;
                        }
                    }
                }

            }

            // Each matched edge adds one entry, so a count below the point count means an edge
            // without a wall.
            if (dividedRoomWalls.Count != poly2.PointCount)
            {
                return poly2;
            }

            return this.CreateOffsetContour(dividedRoomWalls, poly2);
        }

        /// <summary>
        /// Builds ceilingContour from an outline. It joins the outline with the top-view edges of
        /// walls lying completely outside, fills the gaps across walls that have inside and outside
        /// segments on one face with quads between a segment and its opposite, and joins those too.
        /// It then takes the first contour, cleans it and offsets it by the walls. An outline with
        /// fewer than three points leaves ceilingContour null.
        /// </summary>
        private void BuildCeilingContour(Poly2 outlineContour)
        {
            if (ceilingContour != null)
            {
                ceilingContour.Points.Clear();
            }

            ceilingContour = null;

            if (outlineContour == null || outlineContour.PointCount <= 2)
            {
                return;
            }

            BEnvironment environment = AECManager.GetEnvironment(Document);
            BaseObjectCollList buildingWalls = environment.GetObjects(ObjectSearchScope.GivenObject, this, typeof(BaseWall));
            BaseObjectCollList divideRoomWalls = environment.GetObjects(ObjectSearchScope.GivenObject, this, typeof(DivideRoomWall));
            buildingWalls.AddRange(divideRoomWalls);

            Poly2Ex roomContours = new Poly2Ex();
            foreach (BaseObject baseObject in buildingWalls)
            {
                BaseWall wall = (BaseWall)baseObject;
                if (wall.IntersectionMode == IntersectionMode.AdjustItselfOnly || wall.IsCompletelyOutside() == false)
                {
                    continue;
                }

                roomContours.AddContour(wall.TopViewEdgesIntersected);
            }

            Poly2List contours = new Poly2List();
            contours.Add(outlineContour);

            Poly2Ex polyOutlines;
            // Without walls completely outside, the outline is used as it is.
            if (roomContours.ContourCount > 0)
            {
                contours.Add(roomContours.Contours[0]);
                polyOutlines = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, new Poly2Ex(outlineContour), roomContours);
            }
            else
            {
                polyOutlines = new Poly2Ex(outlineContour);
            }

            if (polyOutlines != null && polyOutlines.ContourCount > 0)
            {
                foreach (Poly2 poly2 in polyOutlines.Contours)
                {
                    poly2.Points.RemoveColinearPoints(true);
                }

                WallSegmentList wallSegments = new WallSegmentList();

                roomContours.Contours.Clear();

                foreach (BaseObject baseObject in buildingWalls)
                {
                    BaseWall wall = (BaseWall)baseObject;
                    if (wall.IntersectionMode == IntersectionMode.AdjustItselfOnly || wall.IsCompletelyOutside() == true)
                    {
                        continue;
                    }

                    for (int i = 0; i < wall.WallSides[0].Segments.Count; i++)
                    {
                        WallSegment wallSegment = wall.WallSides[0].Segments[i];

                        if (wallSegment.IsInside == false)
                        {
                            bool flag1 = false;

                            foreach (WallSegment wallSegment1 in wall.WallSides[0].Segments)
                            {
                                if (wallSegment1.IsInside)
                                {
                                    flag1 = true;
                                    break;
                                }
                            }

                            // The face has an inside segment too, so the wall is partly inside;
                            // the strip across it to the opposite face is filled.
                            if (flag1)
                            {
                                WallSegment wallSegment2 = FindOppositeSegment(wallSegment);

                                if (wallSegment2 != null && !wallSegment2.IsInside)
                                {
                                    // The shorter face segment is passed first to
                                    // CreateSegmentQuad, and a segment already used is not used
                                    // again.
                                    if (wallSegment.Length <= wallSegment2.Length)
                                    {
                                        if (!wallSegments.Contains(wallSegment))
                                        {
                                            roomContours.AddContour(CreateSegmentQuad(wallSegment, wallSegment2));
                                            wallSegments.Add(wallSegment);
                                        }
                                    }
                                    else
                                    {
                                        if (!wallSegments.Contains(wallSegment2))
                                        {
                                            roomContours.AddContour(CreateSegmentQuad(wallSegment2, wallSegment));
                                            wallSegments.Add(wallSegment2);
                                        }
                                    }
                                }
                            }
                        }
                    }

                    for (int i = 0; i < wall.WallSides[2].Segments.Count; i++)
                    {
                        WallSegment wallSegment = wall.WallSides[2].Segments[i];

                        if (wallSegment.IsInside == false)
                        {
                            bool flag2 = false;

                            foreach (WallSegment otherSegment in wall.WallSides[2].Segments)
                            {
                                if (otherSegment.IsInside)
                                {
                                    flag2 = true;
                                    break;
                                }
                            }

                            if (flag2)
                            {
                                WallSegment wallSegment2 = FindOppositeSegment(wallSegment);

                                if (wallSegment2 != null && !wallSegment2.IsInside && !wallSegments.Contains(wallSegment) && !wallSegments.Contains(wallSegment2))
                                {
                                    if (wallSegment.Length <= wallSegment2.Length)
                                    {
                                        roomContours.AddContour(CreateSegmentQuad(wallSegment, wallSegment2));
                                    }
                                    else
                                    {
                                        roomContours.AddContour(CreateSegmentQuad(wallSegment2, wallSegment));
                                    }

                                    wallSegments.Add(wallSegment);
                                    wallSegments.Add(wallSegment2);
                                }
                            }
                        }
                    }
                }
            }

            // The fill quads take the outline's winding before the union; if the union throws, the
            // result of the first step is kept.
            if (roomContours.ContourCount > 0 && polyOutlines != null && polyOutlines.ContourCount > 0)
            {
                foreach (Poly2 poly2 in roomContours.Contours) 
                {
                    poly2.Winding = polyOutlines.Contours[0].Winding;
                }

                try
                {
                    polyOutlines = Poly2Clipper.Clip(Poly2Clipper.OperationType.Union, polyOutlines, roomContours);
                }
                catch
                { }
            }

            // The union can give more than one contour; only the first becomes the ceiling
            // contour.
            if (polyOutlines != null && polyOutlines.ContourCount > 0)
            {
                ceilingContour = new Poly2(polyOutlines.Contours[0]);
            }
            else
            {
                ceilingContour = new Poly2(outlineContour);
            }
            
            // Duplicates and near-colinear points are dropped before the offset, so each edge left
            // can be matched to one wall.
            ceilingContour.RemoveDuplicates();
            ceilingContour.Points.RemoveColinearPoints(ceilingContour.Closed, 0.001);
            ceilingContour = OffsetContourByWalls(ceilingContour);
        }

        /// <summary>
        /// Builds the storey's enclosed volume. Each valid outline is swept upward by the storey
        /// height from its level and the prisms are united, then the solid above the cladding of
        /// every roof in the document is subtracted. E.g. a 10 by 8 outline with height 2.8 gives
        /// 224 before the roofs are cut. Roofs without sections get their surfaces rebuilt first,
        /// and the roof solids are disposed at the end. Returns null without outlines.
        /// </summary>
        private Solid CreateVolumeSolid()
        {
            Solid solid = null;

            Poly2List contours = GetOutlineContours();
            contours.RemoveInvalidPolygons();
            contours.RemoveUnnecessaryPoints();

            foreach (Poly2 poly2 in contours)
            {
                if (solid == null)
                {
                    solid = new Solid();
                    solid.Sweep(new Poly3(poly2, Level), new Vector3(0.0, 0.0, Height));
                }
                else
                {
                    Solid solid1 = new Solid();
                    solid1.Sweep(new Poly3(poly2, Level), new Vector3(0.0, 0.0, Height));
                    solid += solid1;
                }
            }

            BaseObjectCollList roofs = AECManager.GetEnvironment(this.objectDocument).GetObjects(ObjectSearchScope.Document, null, new ObjectTypeFilter(typeof(BaseRoof)));
            SolidCollList roofSolids = ((roofs.Count > 0) ? new SolidCollList(roofs.Count) : null);
            foreach (BaseRoof roof in roofs)
            {
                if (roof.Roof.Sections.Count < 1)
                {
                    roof.RebuildSurfaces();
                }

                Solid roofSolid = roof.GetRoofSolid(eRoofSolidTyp.AboveCladding, roof.RoofProps.CladdingProps.CladdingThickness, false);
                if (roofSolid != null && roofSolids != null)
                {
                    roofSolids.Add(roofSolid);
                }
            }

            if (solid != null && roofSolids != null)
            {
                foreach (Solid roofSolid in roofSolids)
                {
                    solid.Difference(roofSolid);
                }
                
                roofSolids.ClearAndDispose();
            }

            return solid;
        }

        public Torvolio.CyCore.Quantities.VolumeResult GetVolumeResult(params object[] options)
        {
            return FormulaCreator.CreateVolumeResult(CreateVolumeSolid());
        }

        /// <summary>
        /// Returns 0 when there is no solid or it cannot be computed.
        /// </summary>
        public double GetVolume(params object[] options)
        {
            double volume = 0;

            Solid solid = CreateVolumeSolid();
            if (solid != null && solid.IsComputable)
            {
                volume = solid.Volume();
            }

            return volume;
        }

        /// <summary>
        /// Sum of the outline areas, e.g. outlines of 80 and 20 give 100.
        /// </summary>
        public double GetArea(params object[] options)
        {
            double area = 0;

            foreach (Poly2 contour in GetOutlineContours())
            {
                area += contour.Area;
            }

            return area;
        }

        public Torvolio.CyCore.Quantities.AreaResult GetAreaResult(params object[] options)
        {
            Poly3ExList areaContours = new Poly3ExList();

            foreach (Poly2 contour in GetOutlineContours())
            {
                Poly3Ex polyEx3 = new Poly3Ex(new Poly3(contour, Level));
                areaContours.Add(polyEx3);
            }

            return FormulaCreator.CreateAreaResult(areaContours);
        }

        /// <summary>
        /// Sum of the outline perimeters.
        /// </summary>
        public double GetLength(params object[] options)
        {
            double length = 0;

            foreach (Poly2 contour in GetOutlineContours())
            {
                length += contour.Length;
            }

            return length;
        }

        /// <summary>
        /// Uses only the first outline, placed at the z of the storey transformation's origin; null
        /// without outlines.
        /// </summary>
        public Torvolio.CyCore.Quantities.LengthResult GetLengthResult(params object[] options)
        {
            Poly2List contours = GetOutlineContours();

            if (contours.Count == 0)
                return null;

            return FormulaCreator.CreateLengthResult(new Poly3(contours[0], Transformation.Matrix.Origin.z));
        }
        #endregion

        #region Helper
        /// <summary>
        /// Finds a segment that starts where wallSegment2 ends: first on the same wall side, then
        /// on any side of the given walls, with wallSegment2 itself excluded by reference. Returns
        /// null if none is found.
        /// </summary>
        static WallSegment FindFollowingSegment(BaseObjectCollList walls, WallSegment wallSegment2)
        {
            foreach (WallSegment seg in wallSegment2.WallSide.Segments)
            {
                if (!object.ReferenceEquals(seg, wallSegment2) && wallSegment2.p2.NearEqual(seg.p1))
                {
                    return seg;
                }
            }

            foreach (BaseWall wall in walls)
            {
                foreach (WallSide ws in wall.WallSides)
                {
                    foreach (WallSegment seg in ws.Segments)
                    {
                        if (!object.ReferenceEquals(seg, wallSegment2) && wallSegment2.p2.NearEqual(seg.p1))
                        {
                            return seg;
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Gathers the segments of the rooms that the wall's segments reference. If a room can list
        /// its own segments on the wall's layer, those are taken. Otherwise the Next chain is
        /// followed from the segment, adding room segments and skipping help points, until it
        /// returns to the segment's geometry, meets a segment already taken, ends where the segment
        /// began, or reaches a segment without a room.
        /// </summary>
        private static WallSegmentList CollectRoomSegments(BaseWall wall)
        {
            WallSegmentList allSegments = new WallSegmentList();
            foreach (WallSide ws in wall.WallSides)
            {
                foreach (WallSegment seg in ws.Segments)
                {
                    if (seg.Reference != null)
                    {
                        BRoom reference = seg.Reference as BRoom;

                        WallSegmentList newRoomSegments = null;

                        if (reference != null)
                        {
                            newRoomSegments = reference.GetWallSegments(wall.Foil);
                        }

                        if (newRoomSegments != null && newRoomSegments.Count > 0)
                        {
                            allSegments.AddRange(newRoomSegments);
                        }
                        else
                        {
                            if (!allSegments.Contains(seg))
                            {
                                allSegments.Add(seg);
                            }

                            WallSegment nextSeg = seg.Next;
                            while (nextSeg != null && nextSeg.Reference != null && nextSeg != seg)
                            {
                                if (nextSeg.p1.NearEqual(seg.p1) && nextSeg.p2.NearEqual(seg.p2))
                                {
                                    break;
                                }

                                if (Util.NearZero(nextSeg.Length))
                                {
                                    nextSeg = nextSeg.Next;
                                    continue;
                                }

                                if (allSegments.Contains(nextSeg))
                                {
                                    break;
                                }

                                if (!allSegments.Contains(nextSeg))
                                {
                                    allSegments.Add(nextSeg);
                                }

                                if (nextSeg.p2.NearEqual(seg.p1))
                                {
                                    break;
                                }

                                nextSeg = nextSeg.Next;
                            }
                        }
                    }
                }
            }

            return allSegments;
        }

        /// <summary>
        /// Finds the segment on the opposite side face, across the wall from wallSegment. Rays of
        /// twice the wall thickness, e.g. 0.6 for a 0.3 wall, are cast perpendicular from both end
        /// points, and the first opposite segment they cross is returned. Front and rear faces have
        /// no opposite and give null.
        /// </summary>
        static WallSegment FindOppositeSegment(WallSegment wallSegment)
        {
            if (wallSegment.WallSide.Location == WallFaceLocation.Front || wallSegment.WallSide.Location == WallFaceLocation.Rear)
            {
                return null;
            }

            BaseWall wall = wallSegment.WallSide.Owner;

            Vector2 perpendicularPos = wallSegment.p2.SubtractNormalized(wallSegment.p1).Perpendiculared();
            Vector2 rayEnd1 = wallSegment.p1.AddedToPoint(wall.Thickness * 2d, perpendicularPos);
            Vector2 rayEnd2 = wallSegment.p2.AddedToPoint(wall.Thickness * 2d, perpendicularPos);

            if (wallSegment.WallSide.Location == WallFaceLocation.Right)
            {
                foreach (WallSegment segment in wall.WallSides[2].Segments)
                {
                    Intersection2.LineIntersectionResult result1 = Intersection2.IntersectionTwoLines(wallSegment.p1, rayEnd1, segment.p1, segment.p2);

                    if (result1.Hit == true && result1.Type == Intersection2.LineIntersectionType.Intersection)
                    {
                        return segment;
                    }

                    Intersection2.LineIntersectionResult result2 = Intersection2.IntersectionTwoLines(wallSegment.p2, rayEnd2, segment.p1, segment.p2);

                    if (result2.Hit == true && result2.Type == Intersection2.LineIntersectionType.Intersection)
                    {
                        return segment;
                    }
                }
            }
            else if (wallSegment.WallSide.Location == WallFaceLocation.Left)
            {
                foreach (WallSegment segment in wall.WallSides[0].Segments)
                {
                    Intersection2.LineIntersectionResult result1 = Intersection2.IntersectionTwoLines(wallSegment.p1, rayEnd1, segment.p1, segment.p2);

                    if (result1.Hit == true && result1.Type == Intersection2.LineIntersectionType.Intersection)
                    {
                        return segment;
                    }

                    Intersection2.LineIntersectionResult result2 = Intersection2.IntersectionTwoLines(wallSegment.p2, rayEnd2, segment.p1, segment.p2);

                    if (result2.Hit == true && result2.Type == Intersection2.LineIntersectionType.Intersection)
                    {
                        return segment;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Builds a contour from lines parallel to each edge, each at its edge's offset, and takes
        /// the crossing of each pair of neighbouring lines as a corner, starting with the last and
        /// first line. Zero-length edges give no line. The result is closed and freed of colinear
        /// and duplicate points.
        /// </summary>
        private Poly2 CreateOffsetContour(ArrayList polyPointOffsets, Poly2 poly2)
        {
            Poly2 roomContour = new Poly2();

            Line2List contourLines = new Line2List();

            // Create lines in the given distance from contour
            for (int i = 0; i < poly2.PointCount; i++)
            {
                int j = i + 1;
                if (j >= poly2.PointCount)
                {
                    j = 0;
                }
                Line2 contourLine = new Line2(poly2.Points[i], poly2.Points[j]);

                if (!Util.NearZero(contourLine.Length))
                {
                    Line2 parallelLine = contourLine.CreateParallel((double)polyPointOffsets[i]);

                    contourLines.Add(parallelLine);
                }
            }

            Line2List newContourLines = new Line2List();

            // Check if the line is shorter than its distance to contour.
            int lineNumber = 0;
            foreach (Line2 line in contourLines)
            {
                int index = lineNumber - 1;
                if (index < 0)
                {
                    index = polyPointOffsets.Count - 1;
                }

                if (line.Length < Util.Abs((double)polyPointOffsets[index]))
                {
                    newContourLines.Add(line);
                }

                lineNumber++;
            }

            // Calculate the contour points
            Vector2 intersection = new Vector2();

            // Parallel lines that do not cross add no corner.
            if (contourLines[0].IntersectLine(contourLines[contourLines.Count - 1], 1.0000000000000002E-10, intersection) != Line2.IntersectLineResult.NoIntersection)
            {
                roomContour.Points.Add(new Vector2(intersection));
            }

            for (int i = 0; i < contourLines.Count - 1; i++)
            {
                if (contourLines[i].IntersectLine(contourLines[i + 1], 1.0000000000000002E-10, intersection) != Line2.IntersectLineResult.NoIntersection)
                {
                    roomContour.Points.Add(new Vector2(intersection));
                }
            }

            roomContour.Closed = true;
            roomContour.Points.RemoveColinearPoints(roomContour.Closed, 0.001);
            roomContour.RemoveDuplicates();

            return roomContour;
        }

        /// <summary>
        /// Four points of the strip between two faces: inner start, inner end, outer start, outer
        /// end, closed.
        /// </summary>
        private static Poly2 CreateSegmentQuad(WallSegment inner, WallSegment outer)
        {
            Poly2 newPatternMat = new Poly2();
            newPatternMat.Points.Add(inner.p1);
            newPatternMat.Points.Add(inner.p2);
            newPatternMat.Points.Add(outer.p1);
            newPatternMat.Points.Add(outer.p2);
            newPatternMat.Closed = true;

            return newPatternMat;
        }

        /// <summary>
        /// Removes dividing-wall segments that sit next to another segment of the same dividing
        /// wall, counting the ring cyclically, and rebuilds the polygon from the start points of
        /// the segments that are not on dividing walls. E.g. ring A, D1, D2, B, where D1 and D2
        /// belong to one dividing wall, loses D1 and D2 and keeps the points of A and B. Without
        /// such pairs both inputs stay untouched.
        /// </summary>
        private static void RemoveDivideRoomWallSegments(Poly2 poly, WallSegmentList segmentList)
        {
            WallSegmentList removeSegs = new WallSegmentList();
            Poly2 newPoly = new Poly2();

            for (int i = 0; i < segmentList.Count; i++)
            {
                WallSegment segment = segmentList[i];
                BaseWall wall = segment.WallSide.Owner;

                if (wall as DivideRoomWall == null)
                {
                    newPoly.Points.Add(segment.p1);
                }
                else
                {
                    int j = i + 1;
                    if (j >= segmentList.Count)
                    {
                        j = 0;
                    }

                    int k = i - 1;
                    if (k < 0)
                    {
                        k = segmentList.Count - 1;
                    }

                    WallSegment nextSegment = segmentList[j];
                    WallSegment previousSegment = segmentList[k];

                    BaseWall nextWall = nextSegment.WallSide.Owner;
                    BaseWall previousWall = previousSegment.WallSide.Owner;

                    if (previousSegment != null && previousWall == wall)
                    {
                        removeSegs.Add(segment);
                    }

                    if (nextSegment != null && nextWall == wall)
                    {
                        removeSegs.Add(segment);
                    }
                }
            }

            if (removeSegs.Count > 0)
            {
                foreach (WallSegment seg in removeSegs)
                {
                    segmentList.Remove(seg);
                }

                poly.Points.Clear();
                poly.CopyValuesFrom(newPoly);
            }
        }

        /// <summary>
        /// Segments of walls on the layer that belong to no room and have non-zero length.
        /// </summary>
        private static WallSegmentList CollectUnreferencedSegments(BFoil foil)
        {
            WallSegmentList wallSegments1 = new WallSegmentList();

            foreach (BaseObject baseObj in foil.BaseObjectList)
            {
                if (baseObj is BaseWall)
                {
                    BaseWall w1 = (BaseWall)baseObj;
                    for (int side = 0; side < 4; side++)
                    {
                        foreach (WallSegment segment in w1.WallSides[side].Segments)
                        {
                            if (segment.Reference == null && (segment.p1.GetDistanceTo(segment.p2) > 0))
                            {
                                wallSegments1.Add(segment);
                            }
                        }
                    }
                }
            }

            return wallSegments1;
        }

        /// <summary>
        /// Records that two walls meet where segment1 ends and segment2 starts. For wall1 the
        /// meeting is its end if segment1 ends where the last segment of its face 0 ends, its
        /// beginning if it ends where the last segment of face 2 ends, and in between otherwise.
        /// wall2 is classed the same way by the start points of its faces' first segments. Null
        /// segments and two segments of one wall are ignored.
        /// </summary>
        private static void ConnectWalls(WallSegment wallSegment1, WallSegment wallSegment2)
        {
            if (wallSegment1 == null || wallSegment2 == null)
            {
                return;
            }

            BaseWall wall1 = wallSegment1.WallSide.Owner;
            BaseWall wall2 = wallSegment2.WallSide.Owner;
            if (wall1 == wall2)
            {
                return;
            }

            WallSegment pSeg = wall1.WallSides[0].LastSegment;
            WallSegment osActual = wall1.WallSides[2].LastSegment;

            WallSegment nSeg = wall2.WallSides[0].FirstSegment;
            WallSegment asActual = wall2.WallSides[2].FirstSegment;

            if (pSeg != null && pSeg.p2.NearEqual(wallSegment1.p2))
            {
                wall1.AddToIntersectedWalls(wall2, IntersectionLocation.End);
            }
            else if (osActual != null && osActual.p2.NearEqual(wallSegment1.p2))
            {
                wall1.AddToIntersectedWalls(wall2, IntersectionLocation.Beginning);
            }
            else
            {
                wall1.AddToIntersectedWalls(wall2, IntersectionLocation.Between);
            }

            if (nSeg != null && nSeg.p1.NearEqual(wallSegment2.p1))
            {
                wall2.AddToIntersectedWalls(wall1, IntersectionLocation.Beginning);
            }
            else if (asActual != null && asActual.p1.NearEqual(wallSegment2.p1))
            {
                wall2.AddToIntersectedWalls(wall1, IntersectionLocation.End);
            }
            else
            {
                wall2.AddToIntersectedWalls(wall1, IntersectionLocation.Between);
            }
        }

        /// <summary>
        /// First segment other than wallSegment whose start equals wallSegment's end, or null.
        /// </summary>
        static WallSegment FindConnectingSegment(WallSegment wallSegment, WallSegmentList allWallSegments)
        {
            foreach (WallSegment segment in allWallSegments)
            {
                if (segment != wallSegment && segment.p1.NearEqual(wallSegment.p2))
                {
                    return segment;
                }
            }

            return null;
        }

        /// <summary>
        /// Traces the ring that starts at a segment of the new wall's right or left face,
        /// collecting the segments and the end points of those that are not help points. It fails
        /// when a segment has no Next, the last one included, when a segment comes round twice, or
        /// when fewer than three corners remain before or after dividing walls are cut out. Each
        /// edge must then have the room on its right, tested 0.001 beside its midpoint. Other faces
        /// return false.
        /// </summary>
        static bool ContourFormedFromWall(BaseWall newWall, int segIndex, WallFaceLocation wallFaceLocation, Poly2 outerContour, WallSegmentList segmentList)
        {
            if (newWall == null)
            {
                throw new BaseArgumentNullException("newWall");
            }

            if (outerContour == null)
            {
                throw new BaseArgumentNullException("poly");
            }

            if (segmentList == null)
            {
                throw new BaseArgumentNullException("segmentList");
            }

            outerContour.Points.Clear();
            segmentList.Clear();

            bool result = true;
            switch (wallFaceLocation)
            {
                case WallFaceLocation.Right:
                case WallFaceLocation.Left:
                    BaseList<WallSegment> wallSegments = new BaseList<WallSegment>();

                    // The face location's value is used directly as the WallSides index.
                    int side = (int)wallFaceLocation;

                    // Start segment
                    WallSegment start = newWall.WallSides[side].Segments[segIndex];
                    WallSegment startSegment = start;
                    // Loop
                    WallSegment nextSegment = start.Next;
                    if (nextSegment == null)
                    {
                        return false;
                    }

                    do
                    {
                        segmentList.Add(start);

                        // Ignore help points
                        if (!Util.NearZero(start.Length, 0.001))
                        {
                            outerContour.Points.Add(start.p2);
                        }

                        // The ring closes when a segment ends at the start point, or when the
                        // start segment's geometry comes round again.
                        if (start.p2.NearEqual(startSegment.p1))
                        {
                            break;
                        }

                        start = nextSegment;

                        if (start == null)
                        {
                            return false;
                        }

                        nextSegment = start.Next;

                        if (nextSegment == null)
                        {
                            return false;
                        }

                        if (wallSegments.ContainsReference(start))
                        {
                            return false;
                        }

                        wallSegments.Add(start);

                        if (start.p1.NearEqual(startSegment.p1) && start.p2.NearEqual(startSegment.p2))
                        {
                            break;
                        }
                    } while (!object.ReferenceEquals(start, startSegment));

                    if (outerContour.PointCount <= 2)
                    {
                        return false;
                    }

                    RemoveDivideRoomWallSegments(outerContour, segmentList);

                    if (outerContour.PointCount <= 2)
                    {
                        return false;
                    }

                    outerContour.Closed = true;

                    for (int i = 0; i < outerContour.PointCount; i++)
                    {
                        int j = i + 1;
                        if (j >= outerContour.PointCount)
                        {
                            j = 0;
                        }

                        Vector2 dir = outerContour.Points[j].SubtractNormalized(outerContour.Points[i]).PerpendicularedRight();
                        Vector2 center = Vector2.MidPoint(outerContour.Points[i], outerContour.Points[j]).AddedToPoint(0.001, dir);

                        if (!outerContour.IsPointInside(center))
                        {
                            result = false;
                            break;
                        }
                    }

                    if (!result)
                    {
                        segmentList.Clear();
                        outerContour.Points.Clear();
                    }

                    return result;
            }

            return false;
        }

        #endregion

    }
}
