using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Printing;
using Torvolio.CyCatalog;
using Torvolio.CaltaRa.Resources;


namespace Torvolio.CaltaRa
{
    /// <summary>
    /// Framework for the AEC Extension
    /// </summary>
    public sealed partial class AECManager
    {
        private static void CyAECLocalize()
        {
            // Nothing is registered if the global text variable list is not available yet.
            TextVariableList variables = DrawUtil.GlobalTextVariables;

            if (variables == null)
                return;

            variables.Add(new AECTextVariable("[$ProjectSiteTitle]", Strings.strTextVarProjectSiteTitle));
            variables.Add(new AECTextVariable("[$ProjectSiteName]", Strings.strTextVarProjectSiteName));
            variables.Add(new AECTextVariable("[$ProjectSiteStreet1]", Strings.strTextVarProjectSiteStreet1));
            variables.Add(new AECTextVariable("[$ProjectSiteStreet2]", Strings.strTextVarProjectSiteStreet2));
            variables.Add(new AECTextVariable("[$ProjectSiteTown]", Strings.strTextVarProjectSiteTown));
            variables.Add(new AECTextVariable("[$ProjectSiteTownOnly]", Strings.strTextVarProjectSiteTownOnly));
            variables.Add(new AECTextVariable("[$ProjectSitePostalCode]", Strings.strTextVarProjectSitePostalCode));
            variables.Add(new AECTextVariable("[$ProjectSiteRemarks]", Strings.strTextVarProjectSiteRemarks));

            variables.Add(new AECTextVariable("[$ProjectPlannerTitle]", Strings.strTextVarProjectPlannerTitle));
            variables.Add(new AECTextVariable("[$ProjectPlannerName]", Strings.strTextVarProjectPlannerName));
            variables.Add(new AECTextVariable("[$ProjectPlannerStreet1]", Strings.strTextVarProjectPlannerStreet1));
            variables.Add(new AECTextVariable("[$ProjectPlannerStreet2]", Strings.strTextVarProjectPlannerStreet2));
            variables.Add(new AECTextVariable("[$ProjectPlannerTown]", Strings.strTextVarProjectPlannerTown));
            variables.Add(new AECTextVariable("[$ProjectPlannerTownOnly]", Strings.strTextVarProjectPlannerTownOnly));
            // The key is spelled "PostaLCode" with a capital L, unlike the site and owner keys;
            // drawings that use this placeholder depend on this exact text.
            variables.Add(new AECTextVariable("[$ProjectPlannerPostaLCode]", Strings.strTextVarProjectPlannerPostalCode));
            variables.Add(new AECTextVariable("[$ProjectPlannerRemarks]", Strings.strTextVarProjectPlannerRemarks));

            variables.Add(new AECTextVariable("[$ProjectOwnerTitle]", Strings.strTextVarProjectOwnerTitle));
            variables.Add(new AECTextVariable("[$ProjectOwnerName]", Strings.strTextVarProjectOwnerName));
            variables.Add(new AECTextVariable("[$ProjectOwnerStreet1]", Strings.strTextVarProjectOwnerStreet1));
            variables.Add(new AECTextVariable("[$ProjectOwnerStreet2]", Strings.strTextVarProjectOwnerStreet2));
            variables.Add(new AECTextVariable("[$ProjectOwnerTown]", Strings.strTextVarProjectOwnerTown));
            variables.Add(new AECTextVariable("[$ProjectOwnerTownOnly]", Strings.strTextVarProjectOwnerTownOnly));
            variables.Add(new AECTextVariable("[$ProjectOwnerPostalCode]", Strings.strTextVarProjectOwnerPostalCode));
            variables.Add(new AECTextVariable("[$ProjectOwnerRemarks]", Strings.strTextVarProjectOwnerRemarks));
        }

        private static readonly Categories categories = new Categories();
        private static readonly Categories privateCategories = new Categories();
        private static readonly AECManagerDocumentHandling DocumentHandling = new AECManagerDocumentHandling();
        /// <summary>
        /// Starts as true.
        /// </summary>
        private static bool RibbonCreated = true;
        internal static BaseObjectCollList DeferredTextUpdates = new BaseObjectCollList();

        public static readonly int wallDrawingPriority = 9;
        public static readonly int ceilingDrawingPriority = 11;
        /// <summary>
        /// Floors are drawn under the walls (8 with walls at 9), so a wall standing in a room is drawn over its floor.
        /// </summary>
        public static readonly int floorDrawingPriority = wallDrawingPriority - 1;
        /// <summary>
        /// Foundations get one priority below walls, which is 8 with walls at 9.
        /// </summary>
        public static readonly int foundationDrawingPriority = wallDrawingPriority - 1;

        #region Document handling

        private static readonly AECMaterialDatabase materialDatabase = new AECMaterialDatabase();
        private static readonly AECMaterialContainer materialContainer = new AECMaterialContainer();

        private sealed partial class AECManagerDocumentHandling
        {
            private int customLayoutFileTypeID = -1;
            private int customProfileFileTypeID = -1;
            private int customOpeningConstructionFileTypeID = -1;
            private int customRailingFileTypeID = -1;
            private int customFenceFileTypeID = -1;

            private int customBarArrangementFileTypeID = -1; // all kind of bar arrangements

            private int customSolidConstructionFileTypeID = -1;

            private int customObjectGroupFileTypeID = -1; // group from the catalog of building blocks

            private int customPowerSymbolfileTypeID = -1;

            /// <summary>
            /// Registers the handlers for document, view and catalog events.
            /// </summary>
            internal AECManagerDocumentHandling()
            {
                Torvolio.CyCore.Application.DocManager.DocumentCreated += new DocumentEventHandler(OnDocumentCreated);
                Torvolio.CyCore.Application.DocManager.DocumentLoading += new DocumentCancelEventHandler(DeserializingDocument);
                Torvolio.CyCore.Application.DocManager.DocumentDeserialized += new DocumentEventHandler(DeserializedDocument);
                Torvolio.CyCore.Application.DocManager.DocumentClosed += new DocumentEventHandler(DocumentClosed);
                Torvolio.CyCore.Application.DocManager.ViewCreated += new ViewEventHandler(ViewCreated);
                Document.RemovingObjects += new Document.RemoveObjectsEventHandler(Document_OnRemoveObjects);
                Document.RemovedObjects += new Document.RemoveObjectsEventHandler(Document_OnRemovedObjects);
                Document.InsertingObjects += new Document.InsertObjectsEventHandler(Document_OnInsertObjects);
                Document.InsertedObjects += new Document.InsertObjectsEventHandler(Document_OnInsertedObjects);
                ChunkEditDialog.AddingChunkDataPages += new EventHandler(Document_OnModifiedState);
            }


            /// <summary>
            /// File type asociated with the custom BLayout.
            /// </summary>
            public int CustomLayoutFileTypeID
            {
                get { return this.customLayoutFileTypeID; }
                set { this.customLayoutFileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with the custom BProfileSymbol.
            /// </summary>
            public int CustomProfileFileTypeID
            {
                get { return this.customProfileFileTypeID; }
                set { this.customProfileFileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with the custom BOpeningConstruction.
            /// </summary>
            public int CustomOpeningConstructionFileTypeID
            {
                get { return this.customOpeningConstructionFileTypeID; }
                set { this.customOpeningConstructionFileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with the custom BRailing.
            /// </summary>
            public int CustomRailingFileTypeID
            {
                get { return this.customRailingFileTypeID; }
                set { this.customRailingFileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with the custom BFence.
            /// </summary>
            public int CustomFenceFileTypeID
            {
                get { return this.customFenceFileTypeID; }
                set { this.customFenceFileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with the custom BPowerSymbol.
            /// </summary>
            public int CustomPowerSymbolfileTypeID
            {
                get { return this.customPowerSymbolfileTypeID; }
                set { this.customPowerSymbolfileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with object groups
            /// </summary>
            public int CustomObjectGroupFileTypeID
            {
                get { return this.customObjectGroupFileTypeID; }
                set { this.customObjectGroupFileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with the custom BarArrangement
            /// </summary>
            public int CustomBarArrangementFileTypeID
            {
                get { return this.customBarArrangementFileTypeID; }
                set { this.customBarArrangementFileTypeID = value; }
            }

            /// <summary>
            /// File type asociated with the  BSolid constructions
            /// </summary>
            public int CustomSolidConstructionFileTypeID
            {
                get { return this.customSolidConstructionFileTypeID; }
                set { this.customSolidConstructionFileTypeID = value; }
            }

            /// <summary>
            /// Makes shure every new document contains a certain project hierarchy
            /// </summary>
            /// <param name="e"></param>
            public static void OnDocumentCreated(DocumentEventArgs e)
            {
                // add new document data
                AECManager.CreateDocumentData(e.Document);

                // insert an additional working plane
                WorkingPlane workingPlane = new WorkingPlane(AECModelNode.InternalAECFoilName);
                // The internal AEC foil is found by this name when a loaded file is repaired, so
                // the environment, building, story and terrain must live on it.
                BFoil foil = new BFoil(e.Document, AECModelNode.InternalAECFoilName, workingPlane, false);
                e.Document.AddFoil(foil, true);

                // insert an environment object which is the root of all others
                BEnvironment environment = new BEnvironment(e.Document);
                // Setup objects are inserted with DontRecord so the starting structure cannot be
                // undone.
                e.Document.Insert(environment, foil, Document.UndoMode.DontRecord);

                // create a building
                BBuilding basement = new BBuilding(e.Document, environment);
                e.Document.Insert(basement, foil, Document.UndoMode.DontRecord);

                // create a story
                StoryProperties storyProps = new StoryProperties();

                // load the default story properties
                if (!storyProps.ReadDefaults(new CyDialogDefaultsEventArgs(storyProps, false)))
                {
                    storyProps.ReadDefaults(new CyDialogDefaultsEventArgs(storyProps, true));
                }

                // set the default name
                storyProps.ObjectName = Strings.strDefaultStoryName;
                // The first story is placed at the building's base level.
                BStory storyLowestBasement = new BStory(e.Document, basement, storyProps, basement.Props.BaseLevel, true);
                e.Document.Insert(storyLowestBasement, foil, Document.UndoMode.DontRecord);

                // add everything to the correct containers
                environment.AddBuilding(basement);
                basement.AddStory(storyLowestBasement);

                BTerrain terrain = new BTerrain(e.Document, environment);
                e.Document.Insert(terrain, foil, Document.UndoMode.DontRecord);
                environment.Terrain = terrain;

                BaseTerrainProperties baseTerrainProperties = Torvolio.CyCore.Application.BaseProps.FindBaseProperties(typeof(BaseTerrain), 0, typeof(BaseTerrainProperties)) as BaseTerrainProperties;
                if (baseTerrainProperties == null) baseTerrainProperties = new BaseTerrainProperties();
                terrain.TerrainObject = new BaseTerrain(e.Document, baseTerrainProperties);
                // The terrain object goes onto the document's foil shell, not the internal AEC
                // foil.
                e.Document.Insert(terrain.TerrainObject, e.Document.FoilShell, Document.UndoMode.DontRecord);

                // add handlers for observing selection and printing sequence changes
                e.Document.SelectingBaseObject += new SelectObjectEventHandler(SelectingBaseObject);
                e.Document.DeselectingBaseObject += new SelectObjectEventHandler(DeselectingBaseObject);
                e.Document.ChangePrintingSequence += new EventHandler(ChangePrintingSequence);
            }

            /// <summary>
            /// Prepares the environment for adding new all stored views (to set foil, remove old views, ...).
            /// </summary>
            /// <param name="e"></param>
            private static void DeserializingDocument(DocumentCancelEventArgs e)
            {
                // References to objects of the previous document are dropped before a new one is
                // loaded; the deferred room texts are filled while loading and processed in
                // DeserializedDocument.
                DeferredTextUpdates.Clear(); // there is no need to keep references to objects of a document we'll discard

                // make sure we will handle internally created foils, even if we've been passed a reference to a prior version of the document
                if (e.Document != null)
                {
                    // Subscribed here and detached in DeserializedDocument, so the reconstruction
                    // repair runs only while loading.
                    e.Document.ReconstructedReferences += new EventHandler(DocumentReconstructedReferences);
                }
            }

            /// <summary>
            /// Finalizes the environment after all views have been added (update intersections, ...).
            /// </summary>
            /// <param name="e"></param>
            private static void DeserializedDocument(DocumentEventArgs e)
            {
                // When the environment is missing, the method returns before the
                // ReconstructedReferences handler is detached and before any repair or handler
                // registration.
                UpdateIntersectionArgs args = new UpdateIntersectionArgs(e.Document);

                // if something unexpected has happened, the environment will be missing -> do nothing
                if (!args.IsValid)
                {
                    return;
                }

                // we've completed reconstructing references by now, no need to receive further events
                args.Document.ReconstructedReferences -= new EventHandler(DocumentReconstructedReferences);

                // Files with major version 0 and minor version 5 or lower can hold 2D views
                // without AEC view properties, so each such view gets a default set and its foil
                // is marked modified so the addition is saved.
                if (args.Document.VersionHigh == 0 && args.Document.VersionLow <= 5)
                {
                    foreach (IView v in e.Document.Views)
                    {
                        if (v != null && v.ViewMap != null)
                        {
                            BView2D bview = v.ViewMap.ViewFoil as BView2D; // use BView2D instead of BView2DAEC so we don't miss existing views

                            if (bview != null)
                            {
                                ViewAECProperties props = bview.Properties.GetTypedObject(typeof(ViewAECProperties)) as ViewAECProperties;

                                if (props == null)
                                {
                                    props = new ViewAECProperties();
                                    props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false)); // copy the settings of the normal, default properties
                                    v.ViewMap.ViewFoil.Properties.Add(props);
                                    ((BFoil)v.ViewMap.ViewFoil).Modified = true;
                                }
                            }
                        }
                    }
                }

                Torvolio.CaltaRa.Elements.Wall.WallIntersector.ValidateFixedIntersections(args.Document);

                bool redrawn = AECManager.BeginIntersectionUpdate(args);
                try
                {
                    BaseObjectCollList allWalls = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseWall), true);
                    BaseObjectCollList walls = new BaseObjectCollList();

                    int count_good = 0;
                    foreach (IBaseObject o in allWalls)
                    {
                        BaseWall wall = (BaseWall)o;
                        // Walls with near-zero length, a non-positive height or coincident
                        // centre-line end points are left out of re-intersection; they still go
                        // through the later loops over all walls.
                        if (!Util.NearZero(wall.Length) && wall.Props.Height > 0 && !Util.NearZero(wall.CenterLine.p1.GetDistanceTo(wall.CenterLine.p2)) )
                        {
                            try
                            {
                                // A wall whose intersection throws is logged and skipped, so one
                                // broken wall does not stop the load; successfully intersected
                                // walls are collected in walls for the layout intersection below.
                                WallIntersector.AddOneWall(wall, wall.Foil, IntersectionMode.Always, true, true, walls, true);
                                count_good++;
                            }
                            catch (BaseWallIntersectionException bwe)
                            {
                                Logging.Log(args.Document, bwe);
                            }
                        }
                    }

                    // Runs after every wall has been intersected, so the story sees each wall in
                    // its final intersected state; the intersect flags on both ends are then set
                    // for every loaded wall.
                    foreach (IBaseObject o in allWalls)
                    {
                        BaseWall wall = (BaseWall)o;
                        BStory story = wall.ParentStory;
                        if (story != null)
                            story.LoadedWall(wall);
                        wall.intersectAtBeginning = true;
                        wall.intersectAtEnd = true;
                    }

                    foreach (BBuilding building in args.Environment.Buildings)
                    {
                        foreach (BStory story in building.Stories)
                        {
                            foreach (IBaseObject o in story.Foils.BaseObjectList)
                            {
                                // Every foil of every story is intersected against the walls
                                // collected above; walls skipped or failed during intersection
                                // take no part here.
                                WallLayoutIntersector.IntersectAll((BFoil)o, walls);
                            }
                        }
                    }

                    try
                    {
                        RoomList roomsFound;

                        try
                        {
                            // Walls are taken out of the view managers while ceilings, walls and
                            // rooms are rebuilt, and the finally block below always puts them
                            // back, even when the repair throws.
                            foreach (IBaseObject o in allWalls)
                            {
                                BaseWall wall = (BaseWall)o;
                                e.Document.ViewManRemove(wall, false);
                            }

                            // remove abandoned ceilings
                            // these should be removed before rooms might be removed
                            foreach (BBuilding building in args.Environment.Buildings)
                            {
                                foreach (BStory story in building.Stories)
                                {
                                    {
                                        story.UpdateCeiling(true);
                                    }
                                }
                            }


                            foreach (IBaseObject o in allWalls)
                            {
                                BaseWall wall = (BaseWall)o;

                                // Inner segment data is refreshed before the rebuild, so the
                                // rebuild works from the current segments.
                                wall.UpdateInnerSegmentData();

                                wall.Rebuild(false, true);

                            }

                            // remove abandoned rooms
                            {
                                // roomsFound collects every room still listed by a story before
                                // any room is removed; the floor check and the room text
                                // assignment below rely on this list.
                                roomsFound = new RoomList();

                                foreach (BBuilding building in args.Environment.Buildings)
                                {
                                    foreach (BStory story in building.Stories)
                                    {
                                        RoomList abandonedRooms = new RoomList();

                                        foreach (BRoom room in story.Rooms)
                                        {
                                            roomsFound.Add(room);

                                            WallSegment ws = room.GetOneSegment();

                                            // A room is treated as abandoned when it has no
                                            // segment, its segment has no reference, or the
                                            // reference belongs to a different room.
                                            if (ws == null || ws.Reference == null || ws.Reference.ObjectGuid != room.ObjectGuid)
                                            {
                                                abandonedRooms.Add(room);
                                            }
                                        }

                                        // Rooms are first collected and then removed, so
                                        // story.Rooms is not changed while it is being enumerated.
                                        foreach (BRoom room in abandonedRooms)
                                        {
                                            story.RemoveRoom(room);
                                        }
                                        // The list is reused for the second pass, which finds
                                        // rooms sitting on the story's foils without being listed
                                        // in story.Rooms.
                                        abandonedRooms.Clear();

                                        foreach (IBaseObject io in story.Foils.BaseObjectList)
                                        {
                                            foreach (IBaseObject o in ((BFoil)io).BaseObjectList)
                                            {
                                                BRoom room = o as BRoom;

                                                if (room != null)
                                                {
                                                    if (!story.Rooms.Contains(room))
                                                    {
                                                        abandonedRooms.Add(room);
                                                    }
                                                }
                                            }
                                        }

                                        foreach (BRoom room in abandonedRooms)
                                        {
                                            story.RemoveRoom(room);
                                        }
                                    }
                                }

                                // remove abandoned internal cladding
                                foreach (IBaseObject o in args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseInternalCladding)))
                                {
                                    BaseInternalCladding cladding = (BaseInternalCladding)o;

                                    if (cladding.Room == null)
                                    {
                                        e.Document.Remove(cladding, Document.UndoMode.DontRecord);
                                    }
                                }

                                // remove abandoned floors
                                foreach (IBaseObject o in args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseFloor)))
                                {
                                    BaseFloor floor = (BaseFloor)o;

                                    // A floor without a room is removed; a floor whose room was
                                    // not in any story's room list at the start of the repair
                                    // causes that room to be removed from its story instead.
                                    if (floor.Room == null)
                                    {
                                        e.Document.Remove(floor, Document.UndoMode.DontRecord);
                                    }
                                    else
                                    {
                                        if (!roomsFound.Contains(floor.Room))
                                        {
                                            if (floor.Room.Story != null)
                                            {
                                                floor.Room.Story.RemoveRoom(floor.Room);
                                            }
                                        }
                                    }
                                }

                                // this code can be executed once per document loading to remove abandoned ceilings
                                // based on former buggy versions of the program abandoned ceilings and openings exist
                                foreach (IBaseObject o in args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseCeiling)))
                                {
                                    BaseCeiling ceiling = (BaseCeiling)o;

                                    // Ceilings with near-zero contour area are removed from the
                                    // document, but the loop still goes on to check their
                                    // openings.
                                    if (Util.NearZero(ceiling.Contour.Area))
                                    {
                                        e.Document.Remove(ceiling, Document.UndoMode.DontRecord);
                                    }

                                    BaseObjectCollList list_del = new BaseObjectCollList();
                                    // Openings whose parent is a wall do not belong in a ceiling's
                                    // opening list; they are collected first so the list is not
                                    // changed while it is enumerated.
                                    foreach (BaseOpening opening in ceiling.Openings)
                                    {
                                        if (opening.Parent != null)
                                        {
                                            if (opening.Parent is BaseWall)
                                            {
                                                list_del.Add(opening);
                                            }
                                        }
                                    }
                                    foreach (IBaseObject item in list_del)
                                    {
                                        BaseOpening opening = (BaseOpening)item;
                                        ceiling.RemoveOpening(opening);
                                    }
                                }

					            // Every entry in DeferredTextUpdates is cast to BRoomText, so only
					            // room texts may be queued there. Each text is attached to the
					            // first room on the same foil whose contour holds the text's
					            // origin; a text that matches no room keeps its parent.
					            foreach (IBaseObject bo in AECManager.DeferredTextUpdates)
                                {
                                    BRoomText roomText = (BRoomText)bo;

                                    foreach (BRoom room in roomsFound)
                                    {
                                        if (room.Foil == roomText.Foil)
                                        {
                                            Vector2 globalPoint = new Vector2(roomText.Transformation.Matrix.Origin);
                                            if (room.Contour.IsPointInside(globalPoint, false, false))
                                            {
                                                roomText.Parent = room;
                                                break;
                                            }
                                        }
                                    }
                                }

                                AECManager.UpdateBAttachedHostObjects(args, null);

                                // local terrain and links between the terrain and its internal terrain must be adjusted
                                if (args.Environment.Terrain.TerrainObject != null)
                                {
                                    args.Environment.Terrain.TerrainObject.Rebuild(false);
                                }
                            }
                        }
                        catch (Exception e1)
                        {
                            // Errors in the room, floor and ceiling repair are logged rather than
                            // rethrown, so the walls are still reinserted and loading goes on.
                            Logging.Log(args.Document, e1);
                        }
                    }
                    finally
                    {
                        foreach (IBaseObject o in allWalls)
                        {
                            BaseWall wall = (BaseWall)o;
                            e.Document.ViewManInsert(wall, false);
                        }
                    }
                }
                catch (Exception e1)
                {
                    Logging.Log(args.Document, e1);
                }
                finally
                {
                    // Redraw is restored and the selection and print-sequence handlers are
                    // attached even when the repair fails, matching what OnDocumentCreated
                    // attaches for new documents.
                    AECManager.EndIntersectionUpdate(args, redrawn);
                    // add handlers for observing container changes
                    e.Document.SelectingBaseObject += new SelectObjectEventHandler(SelectingBaseObject);
                    e.Document.DeselectingBaseObject += new SelectObjectEventHandler(DeselectingBaseObject);
                    e.Document.ChangePrintingSequence += new EventHandler(ChangePrintingSequence);
                }

                // check if terrain contours are valid, or try to repair
                args.Environment.Terrain.ValidateLoadedTerrain();
            }

            private static void DocumentClosed(DocumentEventArgs e)
            {
                if (e.Document == null)
                    return;

                e.Document.SelectingBaseObject -= new SelectObjectEventHandler(SelectingBaseObject);
                e.Document.DeselectingBaseObject -= new SelectObjectEventHandler(DeselectingBaseObject);
                e.Document.ChangePrintingSequence -= new EventHandler(ChangePrintingSequence);
            }

            private static void ViewCreated(ViewEventArgs e)
            {
                if (e.View != null && e.View.ViewMap != null)
                {
                    BEnvironment environment = AECManager.GetEnvironment(e.View.Document);
                    // Assumes the document has an environment with a current building, story and
                    // foil; if any of these is null, the line throws. A view made to draw into its
                    // own foil (graphics and thermal bridge detail views) keeps it.
                    if (e.View.ViewMap.ActiveFoil != e.View.ViewMap.ViewFoil)
                        e.View.ViewMap.ActiveFoil = environment.CurrentBuilding.CurrentStory.CurrentFoil;

                    if (e.View.ViewMap.ViewFoil != null)
                    {
                        if (e.View.ViewMap.ViewFoil is BView2D)
                        {
                            // Only new 2D views receive AEC view properties built from the normal
                            // default properties.
                            ViewAECProperties props = new ViewAECProperties();
                            props.ReadDefaults(new CyDialogDefaultsEventArgs(props, false)); // copy the settings of the normal, default properties
                            e.View.ViewMap.ViewFoil.Properties.Add(props);
                        }
                    }

                    // Types listed as invisible are excluded once per view; the check avoids
                    // duplicate entries.
                    foreach (Type invisibleType in Torvolio.CyCore.Application.InvisibleTypes)
                    {
                        if (!e.View.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Contains(invisibleType))
                        {
                            e.View.ViewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(invisibleType);
                        }
                    }

                    e.View.ViewMap.ViewMan.AdjustVisibility();
                }
            }

            #region Reconstruction of the structure of areas and removed orphaned BFoilAEC

            /// <summary>
            /// This event handler is called, whenever a Document has finished reconstructing references like BView2DAEC.FoilRef.
            /// If we create a Document without user interaction in OnDocumentCreated (usually when we call new Document in CyGUI.MenuCommands.FileNew), we are fine.
            /// If a file is deserialized, a new Document is created without firing an OnDocumentCreated event and the handling of foilInternalAEC becomes a mess.
            /// Without a foilInternalAEC storys aren't added to a building which isn't added to the environment, the view foil isn't set and rooms are lost completly.
            /// The whole environment of an opened file, may be destoyed irrecoverable if we save the document just after we opened it
            /// because the foils storing the structure of the rooms are lost and just leaving the _views_ intact.
            /// </summary>
            /// <param name="sender">The Document with finished references</param>
            /// <param name="e">Arguments of the event, not used by this function</param>
            private static void DocumentReconstructedReferences(object sender, EventArgs e)
            {
                Document doc = sender as Document;

                if (doc != null)
                {
                    BaseObjectCollList bfoilAEC = null;

                    // iterate over all BFoil to find the foilInternalAEC (though for normal DWG files this means a loop without any effect)
                    foreach (IBaseObject obj in doc.DocumentGroup.BaseObjectList)
                    {
                        BFoil foilInternalAEC = obj as BFoil;
                        // For normal DWG files no foil has this name and the loop has no effect.
                        if (foilInternalAEC != null && foilInternalAEC.Name == AECModelNode.InternalAECFoilName)
                        {
                            // found -> remove all orphaned existing BBuilding in the environment

                            BaseObjectCollList removedObjList = null;

                            //iterate over the current BBuildings of the foilInternalAEC to find BBuilding without storys
                            foreach (IBaseObject b in foilInternalAEC.BaseObjectList)
                            {
                                BBuilding building = b as BBuilding;
                                if (building != null)
                                {
                                    // Buildings without stories are orphaned; they are collected
                                    // first and removed after the loop, so the foil's object list
                                    // is not changed during enumeration.
                                    if (building.Stories == null || building.Stories.Count == 0)
                                    {
                                        // found -> remember object, so it can be removed later (no need to clone because both lists are temporary and will get destroyed when returning)
                                        if (removedObjList == null)
                                        {
                                            removedObjList = new BaseObjectCollList(1);
                                        }
                                        removedObjList.Add(building);
                                    }
                                }
                            }

                            //if we found any orphaned BGroup, remove them now
                            if (removedObjList != null)
                            {
                                foreach (IBaseObject bg in removedObjList)
                                {
                                    BBuilding removedBBuilding = (BBuilding)bg;
                                    // we can't use document.Remove since the reference wasn't reconstructed completly and leads to problems
                                    BEnvironment environment = removedBBuilding.Environment;
                                    if (environment != null && environment.Buildings.Contains(removedBBuilding))
                                    {
                                        environment.Buildings.Remove(removedBBuilding);
                                    }

                                    foilInternalAEC.BaseObjectList.Remove(removedBBuilding);
                                }
                            }
                        }
                        else
                        {
                            BFoilAEC foilAEC = obj as BFoilAEC;
                            if (foilAEC != null)
                            {
                                // A foil with no story has its objects removed first, without
                                // recording undo and without updating unused objects; the foil
                                // itself is only marked and is removed from the document group
                                // after the outer loop.
                                if (foilAEC.Story == null)
                                {
                                    // the foil contains objects but isn't used by any story -> remove items first
                                    foreach (IBaseObject o in (BaseObjectCollList)foilAEC.BaseObjectList.Clone())
                                    {
                                        BaseObject baseObj = (BaseObject)o;

                                        doc.Remove(baseObj, Document.UndoMode.DontRecord, false, false); // remove the object directly from container, don't update unused objects
                                    }

                                    // then mark the whole foil for deletion
                                    if (bfoilAEC == null)
                                    {
                                        bfoilAEC = new BaseObjectCollList(1);
                                    }
                                    bfoilAEC.Add(foilAEC);
                                }
                                else if (!foilAEC.Story.Foils.BaseObjectList.Contains(foilAEC))
                                {
                                    foilAEC.Story.Foils.BaseObjectList.Add(foilAEC);
                                }


                                //check foil for objects with height or length equal to zero
                                BaseObjectCollList wallsAEC = null;
                                foreach (IBaseObject io in foilAEC.BaseObjectList)
                                {
                                    BaseWall wallAEC = io as BaseWall;
                                    if (wallAEC != null)
                                    {
                                        // Walls with height or length below 0.0001 are collected
                                        // and then taken straight out of the foil's list, without
                                        // going through the document.
                                        if (Util.NearZero(wallAEC.Height,0.0001) || Util.NearZero(wallAEC.Length, 0.0001))
                                        {
                                            if (wallsAEC == null)
                                            {
                                                wallsAEC = new BaseObjectCollList(1);
                                            }
                                            wallsAEC.Add(io);
                                        }
                                    }
                                }

                                //if we found any objects, remove them now
                                if (wallsAEC != null && wallsAEC.Count>0)
                                {
                                    foreach (IBaseObject io in wallsAEC)
                                    {
                                        foilAEC.BaseObjectList.Remove(io);
                                    }
                                }
                               

                            }
                        }
                    }

                    // Unused foils are removed only after enumerating the document group, so the
                    // list being looped over is not changed.
                    if (bfoilAEC != null && bfoilAEC.Count > 0)
                    {
                        foreach (IBaseObject o in bfoilAEC)
                        {
                            BaseObject baseObj = (BaseObject)o;

                            doc.DocumentGroup.BaseObjectList.Remove(baseObj);
                        }
                    }
                }
            }
            #endregion Reconstruction of the structure of areas

			private static void SelectingBaseObject(object sender, Torvolio.CyCore.SelectObjectEventArgs e)
			{
				CaltaRa.Elements.BaseWall wall = e.BaseObject as CaltaRa.Elements.BaseWall;
				if (wall != null)
					wall.UpdatePickedFace(e, false);
			}

			private static void DeselectingBaseObject(object sender, Torvolio.CyCore.SelectObjectEventArgs e)
			{
				CaltaRa.Elements.BaseWall wall = e.BaseObject as CaltaRa.Elements.BaseWall;
				if (wall != null)
					wall.UpdatePickedFace(e, true);
			}

            /// <summary>
            /// The sender is cast with as, so a sender that is not a ViewMap2D arrives at
            /// SetPrintSequence as null.
            /// </summary>
            private static void ChangePrintingSequence(object sender, EventArgs e)
            {
                AECManager.SetPrintSequence(sender as ViewMap2D);
            }
        }

        #endregion

        /// <summary>
        /// Brings up a <see cref="PrintingSequenceDialog"/> to allow the user to adjust the sequence of BStoryVisibility objects.
        /// </summary>
        /// <param name="viewMap"></param>
        public static void SetPrintSequence(IViewMap viewMap)
        {
            // The dialog opens only for top views; viewMap must not be null, and for any other
            // view type nothing happens.
            if (viewMap.ViewMan is ViewManTopView)
            {
                PrintingSequenceDialog dialog = new PrintingSequenceDialog();
                dialog.SetPrintingMap(viewMap as ViewMap2D);
                dialog.ShowDialog();
            }
        }

        private static void RegisterStaticType(bool inPublicList, string type, Type baseObjectType, string baseObjectName)
        {
            if (type == null)
            {
                // The exception names "category" although the parameter checked here is type.
                throw new BaseArgumentNullException("category");
            }

            if (baseObjectType == null)
            {
                throw new BaseArgumentNullException("baseObjectType");
            }

            if (baseObjectName == null)
            {
                throw new BaseArgumentNullException("baseObjectName");
            }

            // A category is looked up by name in the public or private list and created when it is
            // absent; the type is then added to that category.
            BaseObjectCategory category = (inPublicList ? categories : privateCategories).FindCategoryByName(type, false);
            if (category == null)
            {
                category = new BaseObjectCategory(type);
                if (inPublicList)
                    categories.AddCategory(category);
                else
                    privateCategories.AddCategory(category);
            }

            // The type and its name are added to whichever category was found or created above.
            category.BaseObjectTypes.Add(baseObjectType, baseObjectName);
        }

    }
}
