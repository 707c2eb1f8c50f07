/*
 * Keeps a building model's intersections, joins and clippings up to date when elements are
 * changed, inserted, removed or transformed. It also hosts command handlers for mirroring, camera
 * framing, measuring, position texts and foil fills. Most intersection paths build an
 * UpdateIntersectionArgs from the document and stop when it is not valid. They wrap their work in
 * BeginIntersectionUpdate and EndIntersectionUpdate, with the end call in a finally block, so the
 * view managers are restored even when an update throws. InitializeTransformElements and
 * FinalizeTransformElements work as a pair: the first stores each wall's room segments in its Tag
 * before a transform, and the second rebuilds rooms and intersections afterwards and clears those
 * tags.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Mirror;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.CaltaRa
{
    public sealed partial class AECManager
    {
        /// <summary>
        /// Sends a changed element to the update routine for its type. With mutationUpdate set, the
        /// element goes through the dispatcher even when IsHandledByAECManagerIntersection is
        /// false. Walls are then rejoined through the RejoinWall overload that takes an extra false
        /// argument, and the closing DoMutation call is skipped.
        /// </summary>
        public static void ChangeElement(AECElement element, bool transformed, bool reactive, bool mutationUpdate)
        {
            if (element == null)
            {
                return;
            }
            // Elements outside the intersection handling get no intersection pass. Only those that
            // IsHandledByAecManagerIntersectionHeightDependant accepts are rebuilt, and only when
            // they sit on a foil.
            if (!element.IsHandledByAECManagerIntersection() && !mutationUpdate)
            {
                if (IsHandledByAecManagerIntersectionHeightDependant(element))
                {
                    if (element.Foil == null)
                    {
                        return;
                    }
                    // The returned flag says whether this call switched the view managers off. The
                    // finally block switches them back on only in that case, so if an outer caller
                    // had already disabled them, they stay disabled.
                    var elementViewMansDisabled = element.Document.DisableAllViewMans(element.ViewManUpdateFlags);
                    try
                    {
                        // The element is removed from the view managers before its geometry is
                        // rebuilt and inserted again afterwards, so the views drop the old shape
                        // and pick up the new one.
                        element.Document.ViewManRemove(element, false);
                        element.RebuildForMutation();
                        element.DoMutation();
                        element.Document.ViewManInsert(element, false);
                    }
                    finally
                    {
                        if (elementViewMansDisabled)
                        {
                            element.Document.EnableAllViewMans(true);
                        }
                    }
                    return;
                }
                return;
            }
            var args = new UpdateIntersectionArgs(element.Document);
            if (!args.IsValid)
            {
                return;
            }
            var viewMansDisabled = BeginIntersectionUpdate(args);
            try
            {
                // The wall branch excludes bearers and strip foundations, so a bearer or strip
                // foundation that is also a BaseWall reaches its own branch below. The chain stops
                // at the first type that matches, and IMutatorObject is tried only when no element
                // type above it matches.
                if (element is BaseWall && !(element is BaseBearer) && !(element is BaseStripFoundation))
                {
                    if (mutationUpdate)
                    {
                        RejoinWall(args, element as BaseWall, transformed, reactive, false);
                    }
                    else
                    {
                        RejoinWall(args, element as BaseWall, transformed, reactive);
                    }
                }
                else if (element is BaseBearer)
                {
                    UpdateBearerIntersections(args, element as BaseBearer);
                }
                else if (element is BaseStripFoundation)
                {
                    RejoinMovedStripFoundation(args, element as BaseStripFoundation, transformed, reactive);
                }
                else if (element is BaseCeiling)
                {
                    UpdateIntersectionOfCeiling(args, element as BaseCeiling, reactive);
                }
                else if (element is BaseChimney)
                {
                    ClipOverChimney(args, element as BaseChimney);
                }
                else if (element is BaseInternalCladding)
                {
                    ClipInternalCladding(args, element as BaseInternalCladding);
                }
                else if (element is BaseSupport)
                {
                    UpdateIntersectionElementsOfSupport(args, element as BaseSupport);
                }
                else if (element is BaseRoof)
                {
                    PrivUpdateRoofIntersections(args, element as BaseRoof);
                }
                else if (element is BaseDormer)
                {
                    PrivUpdateDormerIntersections(args, element as BaseDormer);
                }
                else if (element is BaseOpening)
                {
                    HandleOpeningChanged(args, element as BaseOpening);
                }
                else if (element is BaseFloor)
                {
                    UpdateIntersectionElementsOfFloor(args, element as BaseFloor);
                }
                else if (element is BaseStair)
                {
                    UpdateIntersectionOfStair(args, element as BaseStair);
                }
                else if (element is BaseTerrainElement || element is BaseTerrainShaper)
                {
                    // Terrain elements and terrain shapers rebuild the terrain through the
                    // environment, not through an intersection update of their own.
                    RebuildTerrainFor(args.Environment, element);
                }
                else if (element is BaseFoundation)
                {
                    PrivUpdateFoilIntersections(args, element as BaseFoundation);
                }
                else if (element is BaseRailing)
                {
                    PrivUpdateRailingIntersections(args, element as BaseRailing);
                }
                else if (element is IMutatorObject)
                {
                    UpdateSubtractionElementsClipping(args, element as IMutatorObject);
                }
                // A normal change ends with the element's own mutation while the view managers are
                // still held. A mutation update leaves this step out.
                if (!mutationUpdate)
                {
                    element.DoMutation();
                }
            }
            finally
            {
                EndIntersectionUpdate(args, viewMansDisabled);
            }
        }

        /// <summary>
        /// Shorthand for a plain change that is neither a transform nor a mutation update.
        /// </summary>
        public static void ChangeElement(AECElement element, bool reactive)
        {
            ChangeElement(element, false, reactive, false);
        }

        /// <summary>
        /// Recomputes the intersections of the whole story that owns the foil. This happens only
        /// when the inserted list contains at least one element that takes part in intersections.
        /// </summary>
        public static void InsertElements(BFoilAEC foil, BaseObjectCollList objects)
        {
            if (!ContainsIntersectionElements(objects))
            {
                return;
            }
            var args = new UpdateIntersectionArgs(foil.Document);
            if (!args.IsValid)
            {
                return;
            }
            var viewMansDisabled = BeginIntersectionUpdate(args);
            try
            {
                var forFoil = GetStoryFromFoil(args.Document, foil);
                UpdateIntersection(args, forFoil);
            }
            finally
            {
                EndIntersectionUpdate(args, viewMansDisabled);
            }
        }

        /// <summary>
        /// Works like InsertElements with one extra guard: while the document's undo manager is
        /// replaying, nothing is recomputed, so the replayed state is left as it is.
        /// </summary>
        public static void RemoveElements(BFoil foil, BaseObjectCollList objects)
        {
            if (!ContainsIntersectionElements(objects))
            {
                return;
            }
            var args = new UpdateIntersectionArgs(foil.Document);
            if (!args.IsValid)
            {
                return;
            }
            if (args.Document.DocUndoManager.IsReplaying)
            {
                return;
            }
            var viewMansDisabled = BeginIntersectionUpdate(args);
            try
            {
                var forFoil = GetStoryFromFoil(args.Document, foil);
                UpdateIntersection(args, forFoil);
            }
            finally
            {
                EndIntersectionUpdate(args, viewMansDisabled);
            }
        }

        /// <summary>
        /// Stores each wall's current room segments in its Tag before a transform; they stay there
        /// until FinalizeTransformElements sets the tag back to null. A single object needs no
        /// document checks, but several objects first require valid args and a story for the foil.
        /// </summary>
        public static void InitializeTransformElements(BFoil foil, BaseObjectCollList objects)
        {
            if (objects == null || objects.Count == 0)
            {
                return;
            }
            if (objects.Count == 1)
            {
                if (objects[0] is BaseWall baseWall)
                {
                    baseWall.Tag = baseWall.GetRoomSegments();
                }
            }
            else
            {
                var args = new UpdateIntersectionArgs(foil.Document);
                if (!args.IsValid)
                {
                    return;
                }
                if (GetStoryFromFoil(args.Document, foil) == null)
                {
                    return;
                }
                try
                {
                    foreach (var baseObject in objects)
                    {
                        if (baseObject is BaseWall baseWall2)
                        {
                            baseWall2.Tag = baseWall2.GetRoomSegments();
                        }
                    }
                }
                catch (Exception theException)
                {
                    // An exception while collecting segments is logged and ends the loop, so walls
                    // after the failing one keep whatever Tag they had before.
                    Logging.Log(null, theException);
                    return;
                }
            }
        }

        /// <summary>
        /// Brings intersections and rooms up to date after a move, rotation or mirror. A single AEC
        /// element takes the ChangeElement path with transformed set. Several objects are handled
        /// per story: the walls are deleted and placed again, rooms are matched back, ceilings and
        /// intersections are updated, and the host walls of moved openings are clipped again.
        /// </summary>
        public static void FinalizeTransformElements(BFoil foil, BaseObjectCollList transformedObjects, object transformData)
        {
            if (transformedObjects == null || transformedObjects.Count == 0)
            {
                return;
            }
            var args = new UpdateIntersectionArgs(foil.Document);
            if (!args.IsValid)
            {
                return;
            }
            var story = GetStoryFromFoil(args.Document, foil);
            if (story == null)
            {
                return;
            }
            // Works on a copy, so walls can be removed from it further down without touching the
            // caller's list.
            var baseObjectCollList = new BaseObjectCollList(transformedObjects);
            if (baseObjectCollList.Count == 1 && baseObjectCollList[0] is AECElement aecElement)
            {
                ChangeElement(aecElement, true, false, false);
                if (baseObjectCollList[0] is BaseWall baseWall)
                {
                    baseWall.Tag = null;
                }
            }
            else
            {
                var viewMansDisabled = BeginIntersectionUpdate(args);
                try
                {
                    var baseObjectCollList2 = new BaseObjectCollList();
                    var storyList = new StoryList();
                    var savedDeletedRooms = new RoomList();
                    // Collects the walls and the distinct stories they belong to. Objects that are
                    // not walls stay only in the copied list.
                    foreach (var baseObject in baseObjectCollList)
                    {
                        if (baseObject is BaseWall baseWall2)
                        {
                            baseObjectCollList2.Add(baseWall2);
                            if (!storyList.Contains(baseWall2.ParentStory))
                            {
                                storyList.Add(baseWall2.ParentStory);
                            }
                        }
                    }
                    foreach (var bstory in storyList)
                    {
                        // The story's DeletedRooms is read after each single DeleteWall and
                        // gathered here, then written back in full. The story therefore ends up
                        // listing the rooms removed by all of its moved walls together.
                        savedDeletedRooms.Clear();
                        foreach (var baseObject2 in baseObjectCollList2)
                        {
                            var wall = (BaseWall)baseObject2;
                            if (bstory == wall.ParentStory)
                            {
                                bstory.DeleteWall(wall);
                                savedDeletedRooms.AddRange(bstory.DeletedRooms);
                            }
                        }
                        bstory.DeletedRooms.Clear();
                        bstory.DeletedRooms.AddRange(savedDeletedRooms);
                        // isMirrored is true for both rotation and mirror event data. It is false
                        // for anything else, including a plain translation.
                        var isMirrored = false;
                        if (transformData is BaseObjectEventDataRotated || transformData is BaseObjectEventDataMirrored)
                        {
                            isMirrored = true;
                        }
                        foreach (var baseObject3 in baseObjectCollList2)
                        {
                            var wall2 = (BaseWall)baseObject3;
                            if (bstory == wall2.ParentStory)
                            {
                                PostProcessTransformedWall(args, wall2, isMirrored, false, false);
                            }
                        }
                        // Rooms are matched back only when the story now has as many rooms as were
                        // deleted, and only for a translation. A translation's data is a
                        // Vector3List with the offset first, and its z part is dropped when it
                        // becomes a Vector2.
                        if (bstory.Rooms.Count == savedDeletedRooms.Count)
                        {
                            if (transformData is Vector3List translateData)
                            {
                                var entity = new Poly2();
                                var vec = new Vector2(translateData[0]);
                                foreach (var broom in bstory.Rooms)
                                {
                                    foreach (var broom2 in savedDeletedRooms)
                                    {
                                        // Each deleted room's contour is copied into the scratch
                                        // polygon, shifted by the offset and compared with the
                                        // current room; the first match hands its data over.
                                        // Example: a deleted room at (0,0),(4,0),(4,3),(0,3) moved
                                        // by (2,1,0) becomes (2,1),(6,1),(6,4),(2,4), and a
                                        // current room with exactly those points takes it over.
                                        entity.Points.Clear();
                                        entity.CopyValuesFrom(broom2.Contour);
                                        entity.Translate(vec);
                                        if (entity.AllPointsEqual(broom.Contour, true))
                                        {
                                            broom.TakeOverFrom(broom2);
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // Ceilings and intersections are refreshed once per affected story, after the
                    // walls of every story have been placed again.
                    if (baseObjectCollList2.Count > 0)
                    {
                        foreach (var bstory2 in storyList)
                        {
                            bstory2.UpdateCeiling();
                            UpdateIntersection(args, bstory2);
                        }
                    }
                    // Clears the transform tags and removes the walls from the working copy, so
                    // the next pass sees only the remaining objects. The wall list is then reused
                    // to gather host walls.
                    foreach (var baseObject4 in baseObjectCollList2)
                    {
                        var baseWall3 = (BaseWall)baseObject4;
                        baseWall3.Tag = null;
                        baseObjectCollList.Remove(baseWall3);
                    }
                    baseObjectCollList2.Clear();
                    foreach (var baseObject5 in baseObjectCollList)
                    {
                        if (baseObject5 is AECElement aecElement2)
                        {
                            // A moved window or door changes its host wall's cut-outs, so the host
                            // wall is clipped again against the story ceilings and every roof in the
                            // document.
                            if (aecElement2 is BaseWindow || aecElement2 is BaseWindowConstruction || aecElement2 is BaseDoor)
                            {
                                if (aecElement2.Parent is BaseWall)
                                {
                                    var baseWall4 = aecElement2.Parent as BaseWall;
                                    baseObjectCollList2.Add(baseWall4);
                                }
                            }
                        }
                    }
                    if (baseObjectCollList2.Count > 0)
                    {
                        // The ceilings are looked up for the story of the foil that was passed in,
                        // while the roofs come from the whole document.
                        var ceilings = PrivGetCeilingsCollList(args.Environment, ObjectSearchScope.GivenObject, story, true);
                        var roofs = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
                        ClipWalls(args, baseObjectCollList2, ceilings, roofs, false);
                    }
                }
                finally
                {
                    EndIntersectionUpdate(args, viewMansDisabled);
                }
            }
        }

        /// <summary>
        /// Updates the intersections of a newly added story and requires a current building. The
        /// terrain is rebuilt only when the story spans the terrain's top level, that is when Level
        /// &lt; TopLevel &lt;= Level + Height. Example: a story at level 0 with height 2.8 and a
        /// top level of 1.0 triggers a rebuild, but a story at level 3.0 does not.
        /// </summary>
        public static void AddStory(BStory story)
        {
            var args = new UpdateIntersectionArgs(story.Document);
            if (!args.IsValid)
            {
                return;
            }
            if (args.Environment.CurrentBuilding == null)
            {
                return;
            }
            var viewMansDisabled = BeginIntersectionUpdate(args);
            try
            {
                UpdateIntersection(args, story);
                if (args.Environment.Terrain.TerrainObject != null)
                {
                    var storyTop = story.Level + story.Height;
                    if (story.Level < args.Environment.Terrain.TopLevel && storyTop >= args.Environment.Terrain.TopLevel)
                    {
                        args.Environment.Terrain.TerrainObject.Rebuild(false);
                    }
                }
            }
            finally
            {
                EndIntersectionUpdate(args, viewMansDisabled);
            }
        }

        /// <summary>
        /// Refreshes the floors of the rooms the wall touches. Rooms are found through the
        /// Reference of each segment on each wall side, and each room is taken once even when
        /// several segments point to it. Rooms without a floor are skipped.
        /// </summary>
        public static void UpdateRooms(BaseWall wall)
        {
            var args = new UpdateIntersectionArgs(wall.Document);
            if (!args.IsValid)
            {
                return;
            }
            var viewMansDisabled = BeginIntersectionUpdate(args);
            try
            {
                var baseObjectCollList = new BaseObjectCollList();
                foreach (WallSide side in wall.WallSides)
                {
                    foreach (var wallSegment2 in side.Segments)
                    {
                        var broom = wallSegment2.Reference as BRoom;
                        if (broom != null && !baseObjectCollList.Contains(broom))
                        {
                            baseObjectCollList.Add(broom);
                        }
                    }
                }
                foreach (var baseObject in baseObjectCollList)
                {
                    var broom2 = baseObject as BRoom;
                    if (broom2 != null && broom2.Floor != null)
                    {
                        // Uses the same remove, update, insert order as ChangeElement, so the
                        // views redraw the floor with its new intersections.
                        broom2.Floor.Document.ViewManRemove(broom2.Floor, false);
                        UpdateIntersectionElementsOfFloor(args, broom2.Floor);
                        broom2.Floor.Document.ViewManInsert(broom2.Floor, false);
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are logged and not passed on, and the finally block still restores the
                // view managers.
                Logging.Log(null, ex);
            }
            finally
            {
                EndIntersectionUpdate(args, viewMansDisabled);
            }
        }

        /// <summary>
        /// Adds three address data objects to the document, for site, planner and owner. Each one
        /// is filled with its saved dialog defaults before it is added.
        /// </summary>
        public static void CreateDocumentData(Document doc)
        {
            var projectSiteAdressData = new ProjectSiteAdressData();
            projectSiteAdressData.ReadDefaults(new CyDialogDefaultsEventArgs(projectSiteAdressData, false));
            doc.DataObjects.Add(projectSiteAdressData);
            var projectPlannerAdressData = new ProjectPlannerAdressData();
            projectPlannerAdressData.ReadDefaults(new CyDialogDefaultsEventArgs(projectPlannerAdressData, false));
            doc.DataObjects.Add(projectPlannerAdressData);
            var projectOwnerAdressData = new ProjectOwnerAdressData();
            projectOwnerAdressData.ReadDefaults(new CyDialogDefaultsEventArgs(projectOwnerAdressData, false));
            doc.DataObjects.Add(projectOwnerAdressData);
        }

        /// <summary>
        /// When a copy is requested and the selection holds at least one AEC element, the
        /// interactive mirror tool is pushed once and the method returns. Otherwise the document
        /// mirrors the selection directly.
        /// </summary>
        public static void MirrorSelection(Document doc, IView activeView, bool atAxis, bool createCopy)
        {
            foreach (var x in doc.SelectedObjects)
            {
                if (x is AECElement && createCopy)
                {
                    var tool = new ToolMirrorAECElement(activeView.ViewMap, doc, activeView.ActiveFoil, null, atAxis, createCopy);
                    activeView.Document.ToolStack.Push(tool, true);
                    return;
                }
            }
            doc.MirrorSelection(activeView, atAxis, createCopy);
        }

        /// <summary>
        /// Points the 3D camera at the current building, either straight down from above or from
        /// the front, and requires a current building. The front position lies two box depths in
        /// front of the bounds' centre on y. On z it sits at half the span from the first story's
        /// level to the building height; for example, a height of 9 and a first level of -3 give z
        /// = 6. Without bounds, the camera keeps its position and only its angles change.
        /// </summary>
        public static void AdjustBuildingView(bool top, ViewMap3D viewMap3D)
        {
            var environment = GetEnvironment(Application.ActiveDocument);
            var bounds = environment.CurrentBuilding.Bounds;
            Vector3 pos;
            if (bounds != null)
            {
                pos = new Vector3(bounds.SphereCenter.x, bounds.SphereCenter.y - bounds.BoxDepth * 2.0, (environment.CurrentBuilding.GetHeight() - environment.CurrentBuilding.Stories[0].Level) / 2.0);
            }
            else
            {
                pos = viewMap3D.Camera.Position;
            }
            if (top)
            {
                // Angles 0 and 270 give the top view, and the camera is moved to ten times the
                // building height above the centre of the bounds.
                viewMap3D.Camera.SetPhiPsi(0.0, 270.0);
                if (bounds != null)
                {
                    viewMap3D.Camera.MoveTo(bounds.SphereCenter.x, bounds.SphereCenter.y, environment.CurrentBuilding.GetHeight() * 10.0);
                }
            }
            else
            {
                if (bounds != null)
                {
                    viewMap3D.Camera.PositionX = pos.x;
                    viewMap3D.Camera.PositionY = bounds.SphereCenter.y - bounds.BoxDepth * 2.0;
                    viewMap3D.Camera.PositionZ = (environment.CurrentBuilding.GetHeight() - environment.CurrentBuilding.Stories[0].Level) / 2.0;
                }
                viewMap3D.Camera.SetPhiPsi(0.0, 0.0);
                if (bounds != null)
                {
                    viewMap3D.Camera.MoveTo(pos.x, pos.y, pos.z);
                }
            }
            environment.CurrentBuilding.GetOutlineSolid();
            var line = new Line3(viewMap3D.Camera.Position, viewMap3D.Camera.Direction, 1E+06);
            // The view is adjusted toward the centre of the bounds, or toward the origin when
            // there are no bounds.
            viewMap3D.AdjustView(top, (bounds != null) ? bounds.SphereCenter : new Vector3(), pos);
        }

        /// <summary>
        /// Multi-measurement of the whole active foil works only in a top view; any other view
        /// shows a message instead.
        /// </summary>
        public static void OnFullMeasurementClick(IView view)
        {
            if (view.ViewMap.ViewMan is ViewManTopView)
            {
                MultiMeasurement.BMeasureMulti.CreateMultiMeasure(view, Application.ActiveFoil, 0.0, null, null, false);
                return;
            }
            MessageBox.Show(Strings.strMultiMeasureTopViewOnly, Strings.strMultiMeasure);
        }

        /// <summary>
        /// Starts the interactive tool that measures a single wall on the active foil.
        /// </summary>
        public static void OnFullMeasurementOneWallClick(IView view)
        {
            var tool = new MultiMeasurement.MultiFullMeasureTool(Application.ActiveDocument, Application.ActiveFoil, ResourceHelper.GetString("strWall"));
            Application.ActiveDocument.ToolStack.Push(tool, true);
        }

        /// <summary>
        /// Lets the user place position texts for chosen element types on chosen foils in one
        /// undoable step. The stored text and label properties, looked up with indexes 1 and 0 or
        /// newly created when missing, seed the dialog. After OK, the dialog's values are written
        /// back into those shared property objects before any label is touched.
        /// </summary>
        public static void OnAutoPosTextClick(IView view)
        {
            var textProperties = Application.BaseProps.FindBaseProperties(typeof(BChildTextPosition), 1) as TextProperties;
            if (textProperties == null)
            {
                textProperties = new TextProperties(typeof(ChildTextPositionProperties), TextType.TwoD);
            }
            var childTextPositionProperties = Application.BaseProps.FindBaseProperties(typeof(BChildTextPosition), 0) as ChildTextPositionProperties;
            if (childTextPositionProperties == null)
            {
                childTextPositionProperties = new ChildTextPositionProperties(textProperties);
            }
            var typeList = new TypeList();
            typeList.Add(typeof(BaseWall));
            typeList.Add(typeof(BaseWindowConstruction));
            var autoPositionTextSettings = new AutoPositionTextSettings(typeList, childTextPositionProperties);
            autoPositionTextSettings.ReadDefaults(new CyDialogDefaultsEventArgs(autoPositionTextSettings, false));
            childTextPositionProperties.CopyValuesFrom(autoPositionTextSettings.AutoPositionProps);
            childTextPositionProperties.TextProps.CopyValuesFrom(textProperties);
            if (autoPositionTextSettings.ShowDialog() == DialogResult.OK)
            {
                childTextPositionProperties.CopyValuesFrom(autoPositionTextSettings.AutoPositionProps);
                textProperties.CopyValuesFrom(autoPositionTextSettings.AutoPositionProps.TextProps);
                // The undo entry is opened before any change and closed after the finally block.
                // Because errors are caught and logged, it is also closed after a caught error.
                view.Document.DocUndoManager.OpenEntry(UndoManager.UndoType.Changed, Strings.strAutoPosTextPlural);
                try
                {
                    view.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
                    var baseObjectCollList = new BaseObjectCollList();
                    foreach (var foil in autoPositionTextSettings.AffectedFoils)
                    {
                        var bfoil = (BFoil)foil;
                        // The foil's object list is copied before the loop because new labels are
                        // inserted into the same foil while the loop runs.
                        var baseObjectCollList2 = new BaseObjectCollList(bfoil.BaseObjectList);
                        var textPositionList = view.Document.FindBaseObjectsByType<BChildTextPosition>(false, bfoil, true);
                        foreach (var bchildTextPosition in textPositionList)
                        {
                            // Position texts whose parent is not of an affected type are gathered
                            // across all foils and removed together in one call at the end.
                            if (!autoPositionTextSettings.AffectedTypes.Contains(bchildTextPosition.Parent?.GetType()))
                            {
                                baseObjectCollList.Add(bchildTextPosition);
                            }
                        }
                        foreach (var baseObject in baseObjectCollList2)
                        {
                            var aecelem = baseObject as AECElement;
                            // Elements are matched on their exact runtime type, so a subtype of a
                            // listed type is skipped unless it is listed itself.
                            if (aecelem == null || !autoPositionTextSettings.AffectedTypes.Contains(aecelem.GetType()))
                            {
                                continue;
                            }
                            childTextPositionProperties = new ChildTextPositionProperties(autoPositionTextSettings.AutoPositionProps)
                            {
                                ItemText = aecelem.PosName,
                                ItemNumber = aecelem.PosNumber
                            };
                            // An existing label counts only if it is the "PosText 2D" text with
                            // AnyElement scope attached to this element. Such a label is recorded
                            // in the undo entry and updated in place; otherwise a new label is
                            // inserted.
                            var childTextPosition = textPositionList.Find((BChildTextPosition x) => x.Scope == TextScope.AnyElement && x.DataName == "PosText 2D" && x.Parent == aecelem);
                            if (childTextPosition != null)
                            {
                                view.Document.DocUndoManager.CurrentEntry.AddElement(childTextPosition);
                                childTextPosition.Document.DisableAllViewMans(childTextPosition.ViewManUpdateFlags);
                                // The label is removed from the view managers before the property
                                // copy and inserted again afterwards, so the changed label is
                                // redrawn.
                                view.Document.ViewManRemove(childTextPosition, false);
                                childTextPositionProperties.CopyLocalFieldsTo(childTextPosition.TextLabelProps);
                                autoPositionTextSettings.TextProps.CopyValuesTo(childTextPosition.TextProps);
                                childTextPosition.UpdateModified(new BaseObjectEventArgs(childTextPosition, BaseObjectEventDescription.None, null));
                                view.Document.ViewManInsert(childTextPosition, false);
                            }
                            else
                            {
                                var bchildTextPosition2 = new BChildTextPosition(view.Document, (BaseObject)baseObject, view, false, textProperties, childTextPositionProperties, aecelem.GetTextPosition());
                                view.Document.Insert(bchildTextPosition2, bfoil, Document.UndoMode.Redo);
                            }
                        }
                    }
                    if (baseObjectCollList?.Count > 0)
                    {
                        view.Document.Remove(baseObjectCollList, Document.UndoMode.Redo);
                    }
                }
                catch (Exception ex)
                {
                    Logging.Log("AECManager.OnAutoPosTextClick", ex.Message);
                }
                finally
                {
                    view.Document.EnableAllViewMans(true);
                }
                view.Document.DocUndoManager.CloseEntry();
            }
        }

        /// <summary>
        /// Passes the wall, its segment, the distance dst and the side flag on to the
        /// multi-measurement for one wall.
        /// </summary>
        public static void CreateFullMeasurementOneWall(IView view, BFoil foil, double dst, BaseWall wall, Line2 segment, bool isLeft)
        {
            MultiMeasurement.BMeasureMulti.CreateMultiMeasure(view, foil, dst, wall, segment, isLeft);
        }

        /// <summary>
        /// Opens the foil fill dialog for the active foil when it is an AEC foil; otherwise nothing
        /// happens. The dialog lists only objects that provide a custom 2D representation and have
        /// drawing of it switched on. On OK, every view of the document is redrawn, and the dialog
        /// is disposed when the using block ends.
        /// </summary>
        public static void StartFoilFillPropertiesDlg(ViewManTopView tpvm, BFoilAEC activeNodeTag)
        {
            if (Application.ActiveFoil is BFoilAEC bfoilAEC)
            {
                var baseList = new BaseList<BaseObject>();
                foreach (var baseObject in bfoilAEC.BaseObjectList)
                {
                    if (baseObject is ICustom2DRepProvider custom2DRepProvider && custom2DRepProvider.DrawCustom)
                    {
                        baseList.Add((BaseObject)baseObject);
                    }
                }
                using (var foilFillPropertiesDialog = new FoilFillPropertiesDialog())
                {
                    foilFillPropertiesDialog.Initialize(bfoilAEC, tpvm, baseList);
                    if (foilFillPropertiesDialog.ShowDialog() == DialogResult.OK)
                    {
                        tpvm.ViewManDoc.UpdateAllViews(ViewUpdateReason.Undefined, null);
                    }
                }
            }
        }
    }
}
