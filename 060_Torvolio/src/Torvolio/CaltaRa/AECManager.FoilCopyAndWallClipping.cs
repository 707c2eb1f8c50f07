/*
 * Copies a selection of objects from one foil to another, and keeps walls, openings, terrain and
 * roof or ceiling clipping consistent after edits. CopyFoil clones the objects of the source foil
 * into the target foil inside one undo entry. It then gathers the movable copies, runs them
 * through MoveObjects with default offsets, and rewires surface-area references and measure lines
 * to point at the copies. The private helpers serve AECManager's intersection update.
 * Begin/EndIntersectionUpdate bracket a batch on the shared UpdateIntersectionArgs, the opening
 * handlers choose which walls or claddings to recut, and Add/RemoveWallIntersections re-intersect
 * neighbours, gather walls that ceilings or roofs reach through CollectWallsToClip, and hand them
 * to ClipWalls. The static clippingOn flag gates all slab and roof clipping on both wall paths.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa
{
public sealed partial class AECManager
{
    /// <summary>
    /// Copies each entry of objects whose Foil is sourceFoil into targetFoil and skips entries on
    /// any other foil. The caller's objects list is changed: on return it holds the copies that
    /// passed the filter below, not the originals.
    /// </summary>
    public static void CopyFoil(Torvolio.CyCore.Document document, BaseObjectCollList objects, BFoilAEC sourceFoil, BFoilAEC targetFoil)
    {
        // The view managers are re-enabled in finally only when this call disabled them, so an
        // outer caller that had already disabled them keeps them disabled.
        var viewMansDisabled=document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
        try
        {
            // Only the copy loop and the first measure-line insertion fall inside this undo entry.
            // The move, the reference rewiring and the measure rebuild run after CloseEntry.
            document.DocUndoManager.OpenEntry((UndoManager.UndoType)0, Strings.strFoil);
            var buildBuilding=sourceFoil.Story.Building;
            var storyTransferProperties=new StoryTransferProperties();
            var guidMapping=new Dictionary<BaseObject, Guid>();
            var surfaceAreaWithReferences=new List<BaseSurfaceArea>();
            // Surface areas in the selection that hold guid references are kept here. Only
            // originals referenced by one of them get an entry in guidMapping.
            foreach (IBaseObject item in objects)
            {
                var baseSurfaceArea=item as BaseSurfaceArea;
                if (baseSurfaceArea != null && baseSurfaceArea.ReferencedGuids?.Count>0)
                {
                    surfaceAreaWithReferences.Add(baseSurfaceArea);
                }
            }
            // The one-way references and the two guid lists are created once and shared by every
            // CopyObjectToNewFoil call, so data gathered for one copy is visible to the later
            // copies.
            var objectsReferencedBySurfaceArea = sourceFoil.Story.Building.CollectOneWayReferences(sourceFoil, storyTransferProperties);
            var newObjCollListBeingOwnerOfTheirReferencedGuids = new GuidCollList();
            var numCollList = new GuidCollList();
            for (var index = 0; index < objects.Count; index++)
            {
                var baseObject = (BaseObject)objects[index];
                if ((object)baseObject.Foil == (object)sourceFoil)
                {
                    // The target's count is taken before the copy, and a new item at that index is
                    // treated as the clone of baseObject. Example: the target holds 5 objects and
                    // the copy adds one, so BaseObjectList[5] is mapped as the copy.
                    var count=((BGroup)targetFoil).BaseObjectList.Count;
                    buildBuilding.CopyObjectToNewFoil(baseObject, storyTransferProperties, targetFoil, objectsReferencedBySurfaceArea, newObjCollListBeingOwnerOfTheirReferencedGuids, numCollList);
                    if (((BGroup)targetFoil).BaseObjectList.Count>count)
                    {
                        var baseObject1=((BGroup)targetFoil).BaseObjectList[count];
                        // Only originals referenced by a selected surface area are mapped, and
                        // only once. A duplicate entry in objects is ignored by the ContainsKey
                        // check.
                        if (surfaceAreaWithReferences.FindAll(ba => ba.ReferencedGuids.Contains(baseObject.ObjectGuid)).Count>0&&!guidMapping.ContainsKey(baseObject))
                        {
                            guidMapping.Add(baseObject, baseObject1.ObjectGuid);
                        }
                    }
                }
            }
            // A copy of the target list is enumerated, so any change to that list during
            // InsertLines does not disturb the loop.
            foreach (IBaseObject resultObject in new BaseObjectCollList(((BGroup)targetFoil).BaseObjectList))
            {
                var measure=resultObject as BMeasure;
                if (measure!=null)
                {
                    measure.InsertLines(Document.UndoMode.None);
                }
            }
            document.DocUndoManager.CloseEntry();
            // From here objects is reused as the output list for the copies selected below.
            objects.Clear();
            foreach (IBaseObject resultObject in ((BGroup)targetFoil).BaseObjectList)
            {
                var baseObject = (BaseObject)resultObject;
                // Measure lines are skipped, as are AEC elements that are part of a tree and
                // objects that have a mutation parent. Only top-level objects that report
                // mutability for either of the two modification values are collected.
                if (!(baseObject is BMeasureLine))
                {
                    var aecElement = baseObject as AECElement;
                    if (aecElement==null||!aecElement.IsPartOfTree)
                    {
                        if (baseObject.IsMutableBy((Modifications)4)||baseObject.IsMutableBy((Modifications)8))
                        {
                            if (baseObject.GetMutationParent((Modifications)12)==null)
                            {
                                objects.Add((IBaseObject)baseObject);
                            }
                        }
                    }
                }
            }
            // The loop adds one default offset per collected object, keeping offsets aligned index
            // by index with objects for MoveObjects.
            var offsets = new Vector3List();
            foreach (IBaseObject resultObject in objects)
            {
                var baseWall = resultObject as BaseWall;
                if (baseWall!=null)
                {
                    baseWall.Reset();
                }
                offsets.Add(new Vector3());
            }
            // The document's move handling is run on the copies with default-constructed offsets.
            document.MoveObjects(objects, offsets, false);
            // The copied surface areas still carry the originals' guids. Each referenced guid is
            // compared against every original in guidMapping, and a match is rewired to the copy's
            // guid. The work grows with the number of references times the number of mappings.
            foreach (IBaseObject item in objects)
            {
                var baseSurfaceArea=item as BaseSurfaceArea;
                if (baseSurfaceArea!=null&&baseSurfaceArea.ReferencedGuids!=null)
                {
                    for (var index=0;index<baseSurfaceArea.ReferencedGuids.Count;++index)
                    {
                        var referencedGuid=baseSurfaceArea.ReferencedGuids[index];
                        foreach (var keyValuePair in guidMapping)
                        {
                            if (keyValuePair.Key.ObjectGuid==referencedGuid)
                            {
                                baseSurfaceArea.UpdateReferencesAfterCopying(keyValuePair.Key, guidMapping[keyValuePair.Key]);
                            }
                        }
                    }
                }
            }
            // Each copied measure has its lines removed, recreated without a 2D view manager and
            // reinserted, all without undo recording.
            foreach (IBaseObject item in objects)
            {
                var measure=item as BMeasure;
                if (measure!=null)
                {
                    measure.RemoveLines(Document.UndoMode.None);
                    measure.CreateLines((ViewMan2D)null);
                    measure.InsertLines(Document.UndoMode.None);
                }
            }
        }
        finally
        {
            // Pairs with the DisableAllViewMans call above, so the view managers come back on even
            // when the copy throws.
            if (viewMansDisabled)
            {
                document.EnableAllViewMans(true);
            }
        }
    }
    /// <summary>
    /// Shorthand for the overload below with includeOwner set to false.
    /// </summary>
    private static bool BeginIntersectionUpdate(UpdateIntersectionArgs arg)
    {
        return AECManager.BeginIntersectionUpdate(arg, false);
    }
    /// <summary>
    /// Returns whether this call disabled the view managers. The caller must pass that value to
    /// EndIntersectionUpdate. ProcessingDepth counts nested updates on the shared args.
    /// </summary>
    private static bool BeginIntersectionUpdate(UpdateIntersectionArgs arg, bool includeOwner)
    {
        var flag=arg.Document.DisableAllViewMans(ViewMan.DefaultViewManUpdateFlags);
        ++arg.ProcessingDepth;
        return flag;
    }
    /// <summary>
    /// Counterpart of BeginIntersectionUpdate: it closes the progress dialog and decrements
    /// ProcessingDepth. It re-enables the view managers only when the begin call reported that it
    /// disabled them.
    /// </summary>
    private static void EndIntersectionUpdate(UpdateIntersectionArgs arg, bool enabled)
    {
        arg.CloseProgressDialog();
        --arg.ProcessingDepth;
        if (enabled)
        {
            arg.Document.EnableAllViewMans(true);
        }
    }
    /// <summary>
    /// A linear Contains check keeps the list free of duplicates, so a wall found by both the
    /// ceiling pass and the roof pass is clipped once.
    /// </summary>
    private static void AddUnique(BaseObjectCollList list, BaseObject obj)
    {
        if (list.Contains((IBaseObject)obj))
        {
            return;
        }
        list.Add((IBaseObject)obj);
    }
    /// <summary>
    /// Returns true at the first AEC element handled by the intersection logic. A null or empty
    /// list gives false, and objects that are not AEC elements are ignored.
    /// </summary>
    private static bool ContainsIntersectionElements(BaseObjectCollList objects)
    {
        if (objects==null)
        {
            return false;
        }
        foreach (IBaseObject resultObject in objects)
        {
            var aecElement = resultObject as AECElement;
            if (aecElement!=null&&aecElement.IsHandledByAECManagerIntersection())
            {
                return true;
            }
        }
        return false;
    }
    /// <summary>
    /// A parentless opening is ignored. An opening in a roof is cut out of every internal cladding
    /// in the document. An opening in a ceiling triggers an intersection update of every wall in
    /// the document. Any other parent does nothing.
    /// </summary>
    private static void HandleOpeningAdded(UpdateIntersectionArgs arg, BaseOpening op)
    {
        if (op.Parent==null)
        {
            return;
        }
        var environment=arg.Environment;
        if (op.Parent is BaseRoof)
        {
            foreach (IBaseObject internalCladding in environment.GetObjects(ObjectSearchScope.Document, (BaseObject)null, typeof (BaseInternalCladding)))
            {
                var internalCladding1 = (BaseInternalCladding)internalCladding;
                // Each cladding is taken out of the view managers while its geometry is cut and
                // put back afterwards.
                arg.Document.ViewManRemove((BaseObject)internalCladding1, false);
                internalCladding1.CutOutOpening(op);
                arg.Document.ViewManInsert((BaseObject)internalCladding1, false);
            }
        }
        else
        {
            if (!(op.Parent is BaseCeiling))
            {
                return;
            }
            // Any ceiling opening re-intersects every wall in the document, not only the walls
            // beneath it.
            var objectsEx=environment.GetObjects(ObjectSearchScope.Document, (BaseObject)null, typeof (BaseWall), true);
            var baseObjectCollList=new BaseObjectCollList();
            foreach (IBaseObject baseObject in objectsEx)
            {
                var baseWall = (BaseWall)baseObject;
                baseObjectCollList.Add((IBaseObject)baseWall);
            }
            AECManager.UpdateIntersection(arg, baseObjectCollList, ObjectSearchScope.Document, (AECElement)null);
        }
    }
    /// <summary>
    /// A parentless opening needs no separate check here. With a null Parent both type tests are
    /// false, so the method returns at the ceiling test. Roof openings reclip all internal cladding
    /// rather than undoing a single cut.
    /// </summary>
    private static void HandleOpeningRemoved(UpdateIntersectionArgs arg, BaseOpening trg)
    {
        var environment=arg.Environment;
        if (trg.Parent is BaseRoof)
        {
            AECManager.ClipInternalCladding(arg);
        }
        else
        {
            if (!(trg.Parent is BaseCeiling))
            {
                return;
            }
            var objectsEx=environment.GetObjects(ObjectSearchScope.Document, (BaseObject)null, typeof (BaseWall), true);
            var baseObjectCollList=new BaseObjectCollList();
            foreach (IBaseObject baseObject in objectsEx)
            {
                var baseWall = (BaseWall)baseObject;
                baseObjectCollList.Add((IBaseObject)baseWall);
            }
            AECManager.UpdateIntersection(arg, baseObjectCollList, ObjectSearchScope.Document, (AECElement)null);
        }
    }
    /// <summary>
    /// A changed roof opening reclips the internal cladding. A changed wall opening reclips its own
    /// wall plus the walls of the adjacent story against the current building's ceilings and the
    /// document's roofs. Openings with other parents, or on a foil without a story, are ignored.
    /// </summary>
    private static void HandleOpeningChanged(UpdateIntersectionArgs arg, BaseOpening opening)
    {
        if (opening.Parent is BaseRoof)
        {
            AECManager.ClipInternalCladding(arg);
        }
        else
        {
            var parent=opening.Parent as BaseWall;
            if (parent==null)
            {
                return;
            }
            var storyFromFoil=AECManager.GetStoryFromFoil(arg.Document, opening.Foil);
            if (storyFromFoil==null)
            {
                return;
            }
            var baseObjectCollList=new BaseObjectCollList();
            baseObjectCollList.Add((IBaseObject)parent);
            // Walls of the adjacent story are included because ClipWalls cuts openings from
            // adjacent-story walls that overlap this story into the walls they hit.
            var wallsFromAdjacentStory=parent.GetWallsFromAdjacentStory(parent.ParentStory, (BaseOpening)null, true, true);
            if (wallsFromAdjacentStory!=null)
            {
                foreach (BaseWall baseWall in wallsFromAdjacentStory)
                {
                    baseObjectCollList.Add((IBaseObject)baseWall);
                }
            }
            var objectsBK=AECManager.PrivGetCeilingsCollList(arg.Environment, ObjectSearchScope.CurrentBuilding, (BStory)null, true);
            var objectsEx=arg.Environment.GetObjects(ObjectSearchScope.Document, (BaseObject)null, typeof (BaseRoof), true);
            // Passing true makes ClipWalls rebuild each wall before clipping it.
            AECManager.ClipWalls(arg, baseObjectCollList, objectsBK, objectsEx, true);
        }
    }
    /// <summary>
    /// Terrain elements and terrain shapers are kept in separate lists. Adding either kind rebuilds
    /// the whole terrain object, and any other element type is ignored.
    /// </summary>
    private static void AddTerrainElement(BEnvironment environment, AECElement element)
    {
        var terrainElement = element as BaseTerrainElement;
        if (terrainElement!=null)
        {
            environment.Terrain.TerrainElements.Add(terrainElement);
            environment.Terrain.TerrainObject.Rebuild(false);
        }
        else
        {
            var terrainShaper = element as BaseTerrainShaper;
            if (terrainShaper==null)
            {
                return;
            }
            environment.Terrain.TerrainShaper.Add(terrainShaper);
            environment.Terrain.TerrainObject.Rebuild(false);
        }
    }
    /// <summary>
    /// Mirrors AddTerrainElement: it removes the element from the matching list and rebuilds the
    /// terrain. Non-terrain elements are ignored.
    /// </summary>
    private static void RemoveTerrainElement(BEnvironment environment, AECElement element)
    {
        var terrainElement = element as BaseTerrainElement;
        if (terrainElement!=null)
        {
            environment.Terrain.TerrainElements.Remove(terrainElement);
            environment.Terrain.TerrainObject.Rebuild(false);
        }
        else
        {
            var terrainShaper = element as BaseTerrainShaper;
            if (terrainShaper==null)
            {
                return;
            }
            environment.Terrain.TerrainShaper.Remove(terrainShaper);
            environment.Terrain.TerrainObject.Rebuild(false);
        }
    }
    /// <summary>
    /// Rebuilds the terrain without changing its lists, and only for terrain elements or shapers.
    /// </summary>
    private static void RebuildTerrainFor(BEnvironment environment, AECElement element)
    {
        if (!(element is BaseTerrainShaper)&&!(element is BaseTerrainElement))
        {
            return;
        }
        environment.Terrain.TerrainObject.Rebuild(false);
    }
    /// <summary>
    /// For each clip side whose Owner is found in objectsBeforeNew, it replaces the side's segments
    /// with those of the owner's side pointing the same way. It checks WallSides 0 to 3 and stops
    /// at the first NearEqual direction. Sides whose owner is not in the list keep their segments,
    /// and a null argument does nothing.
    /// </summary>
    private static void RestoreClipSideSegments(ArrayList clipSides, BaseObjectCollList objectsBeforeNew)
    {
        if (clipSides==null||objectsBeforeNew==null)
        {
            return;
        }
        foreach (WallSide clipSide in clipSides)
        {
            var ownerIndex=objectsBeforeNew.IndexOf((IBaseObject)clipSide.Owner);
            if (ownerIndex>=0)
            {
                var baseWall=(BaseWall)objectsBeforeNew[ownerIndex];
                for (var index=0;index<4;++index)
                {
                    if (baseWall.WallSides[index].Direction.NearEqual(clipSide.Direction))
                    {
                        var collection=new WallSegmentList(baseWall.WallSides[index].Segments);
                        clipSide.Segments.Clear();
                        clipSide.Segments.AddRange(collection);
                        break;
                    }
                }
            }
        }
    }
    /// <summary>
    /// Appends, without duplicates, each wall in the given scope that the clipping objects can
    /// affect. A null list of clipping objects, or a scope with no walls, adds nothing. The
    /// existing contents of wallsToBeClipped are kept.
    /// </summary>
    private static void CollectWallsToClip(BEnvironment environment, ObjectSearchScope searchScope, BaseObject scope, AECManager.ClipObjectType clipObjectType, BaseObjectCollList clippingObjects, BaseObjectCollList wallsToBeClipped)
    {
        if (clippingObjects==null)
        {
            return;
        }
        var objectsEx=environment.GetObjects(searchScope, scope, typeof (BaseWall), true);
        if (objectsEx.Count==0)
        {
            return;
        }
        switch (clipObjectType)
        {
            case AECManager.ClipObjectType.Roof:
                foreach (IBaseObject baseObject in objectsEx)
                {
                    var wall = (BaseWall)baseObject;
                    if (wall!=null&&wall.HullSolid!=null&&!wall.HullSolid.IsEmpty)
                    {
                        try
                        {
                            // A wall flagged as clipped is always chosen again, whether or not any
                            // roof still reaches it.
                            if (wall.isClipped)
                            {
                                AECManager.AddUnique(wallsToBeClipped, (BaseObject)wall);
                                continue;
                            }
                            foreach (IBaseObject clippingObject in clippingObjects)
                            {
                                var roof = (BaseRoof)clippingObject;
                                // A wall is tested only when its UpperLevel reaches the roof's
                                // lowest point. Example: roof level 6.0 and Roof.Min.z 0.5 give a
                                // threshold of 6.5. A wall with UpperLevel 6.2 is skipped for that
                                // roof, and one with 7.0 goes on to the dormer or bounds test.
                                if (wall.UpperLevel>=roof.GetLevelZ()+roof.Roof.Min.z)
                                {
                                    if (wall.IsDormerWall)
                                    {
                                        AECManager.AddUnique(wallsToBeClipped, (BaseObject)wall);
                                    }
                                    else
                                    {
                                        // A temporary roof solid is built for each wall-roof pair
                                        // and disposed after the test. Only bounding boxes are
                                        // compared, so a wall whose box merely overlaps the roof's
                                        // box is also chosen.
                                        var roofSolid = AECManager.PrivGetRoofSolidFromActiveFoil(environment, roof, eRoofSolidTyp.AboveConstructionLayer, true, false, false);
                                        if (roofSolid!=null)
                                        {
                                            var bounds1 = wall.HullSolid.GetBounds();
                                            var bounds2 = roofSolid.GetBounds();
                                            if (bounds1.IntersectsBounds(bounds2))
                                            {
                                                AECManager.AddUnique(wallsToBeClipped, (BaseObject)wall);
                                            }
                                            roofSolid.Dispose();
                                        }
                                    }
                                }
                            }
                        }
                        catch
                        {
                            // If testing a wall throws, the wall is added anyway, so a failed test
                            // never leaves it unclipped.
                            AECManager.AddUnique(wallsToBeClipped, (BaseObject)wall);
                        }
                    }
                }
                break;
            case AECManager.ClipObjectType.Ceiling:
                foreach (IBaseObject baseObject1 in objectsEx)
                {
                    var parentWall = (BaseWall)baseObject1;
                    foreach (IBaseObject baseObject2 in clippingObjects)
                    {
                        var parentCeiling = (BaseCeiling)baseObject2;
                        // The ceiling must sit on the wall's own story, and at least one point of
                        // the wall's intersected top-view edges must lie inside the ceiling
                        // contour.
                        if (AECManager.GetStoryFromFoil(((BaseObject)parentCeiling).Document, ((BaseObject)parentCeiling).Foil)==parentWall.ParentStory&&parentCeiling.Contour.IsAnyPointInside(parentWall.TopViewEdgesIntersected))
                        {
                            AECManager.AddUnique(wallsToBeClipped, (BaseObject)parentWall);
                        }
                    }
                }
                break;
        }
    }
    /// <summary>
    /// Builds four roof solid lists once, index-aligned with roofs. List 1 is used for inner walls
    /// and list 2 for dormer walls. List 3 is an extra pass for dormer walls, except the dormer's
    /// secondary front wall whose supporting point type is 0. List 4 is used for all other walls.
    /// Each wall then gets its roof clip, opening cuts from walls of the adjacent story, ceiling
    /// clips (dormer walls excepted) and the clipped flag. A null or empty wallsToClip returns
    /// before any solid is built.
    /// </summary>
    private static void ClipWalls(UpdateIntersectionArgs arg, BaseObjectCollList wallsToClip, BaseObjectCollList slabs, BaseObjectCollList roofs, bool intersectOnlyNoRefs)
    {
        if (wallsToClip==null||wallsToClip.Count==0)
        {
            return;
        }
        // The progress sequence is sized to the wall count and advanced once per wall below.
        arg.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strWallPlural, wallsToClip.Count);
        var environment=arg.Environment;
        SolidCollList solidCollList1=null;
        SolidCollList solidCollList2=null;
        SolidCollList solidCollList3=null;
        SolidCollList solidCollList4=null;
        if (roofs!=null)
        {
            solidCollList1=new SolidCollList(roofs.Count);
            solidCollList2=new SolidCollList(roofs.Count);
            solidCollList3=new SolidCollList(roofs.Count);
            solidCollList4=new SolidCollList(roofs.Count);
            foreach (IBaseObject roofObject in roofs)
            {
                var roof = (BaseRoof)roofObject;
                solidCollList1.Add(AECManager.PrivGetRoofSolidFromActiveFoil(environment, roof, eRoofSolidTyp.AboveConstructionLayer, true, false, false));
                solidCollList2.Add(AECManager.PrivGetRoofSolidFromActiveFoil(environment, roof, eRoofSolidTyp.AboveRaftersCladding, true, false, false));
                solidCollList3.Add(AECManager.PrivGetRoofSolidFromActiveFoil(environment, roof, eRoofSolidTyp.BelowTopSideOfIntenalCladdingLayer, false, true, false));
                solidCollList4.Add(AECManager.PrivGetRoofSolidFromActiveFoil(environment, roof, eRoofSolidTyp.AboveConstructionLayer, false, false, false));
            }
        }
        foreach (IBaseObject wall1 in wallsToClip)
        {
            var wall2 = (BaseWall)wall1;
            arg.ProgressNextElement();
            // The wall leaves the view managers before any change and is reinserted in finally,
            // even when clipping throws.
            environment.Document.ViewManRemove((BaseObject)wall2, false);
            try
            {
                if (intersectOnlyNoRefs)
                {
                    // When the flag is set, the wall is rebuilt first so clipping starts from
                    // fresh geometry.
                    wall2.Rebuild(false, false);
                }
                // The volume before clipping is kept to detect whether any clip or cut changed the
                // wall.
                var volume=wall2.GetVolume(null);
                if (wall2.IsDormerWall)
                {
                    if (solidCollList2!=null)
                    {
                        wall2.ClipAgainstRoofSolids(solidCollList2);
                    }
                    var flag=true;
                    var parent=wall2.Parent as BaseDormer;
                    // The dormer's secondary front wall with supporting point type 0 gets only the
                    // rafters-cladding clip, not the internal-cladding one.
                    if (parent!=null&&parent.DormerProperties.SecFront.WallInfo.WallGuid==((BaseObject)wall2).ObjectGuid&&parent.DormerProperties.SecFront.WallInfo.SupportingPointType==0)
                    {
                        flag=false;
                    }
                    if (flag&&solidCollList3!=null)
                    {
                        wall2.ClipAgainstRoofSolids(solidCollList3);
                    }
                }
                else if (wall2.IsInnerWall()&&solidCollList1!=null)
                {
                    wall2.ClipAgainstRoofSolids(solidCollList1);
                }
                else if (solidCollList4!=null)
                {
                    wall2.ClipAgainstRoofSolids(solidCollList4);
                }
                var objectCollList=new BaseOpeningList();
                var openingsBelow=false;
                var adjacentStory=wall2.GetWallsFromAdjacentStory(wall2.ParentStory, (BaseOpening)null, false, true);
                // Openings in adjacent-story walls that overlap this wall's story and hit this
                // wall are collected first and cut out afterwards. openingsBelow is true exactly
                // when that list is non-empty.
                if (adjacentStory!=null&&adjacentStory.Count>0)
                {
                    foreach (BaseWall baseWall in adjacentStory)
                    {
                        foreach (BaseOpening openingsBelow1 in baseWall.Openings)
                        {
                            if (AECManager.OpeningOverlapsStory(openingsBelow1, ((BaseObject)baseWall).Foil)&&AECManager.OpeningHitsWall(openingsBelow1, wall2))
                            {
                                objectCollList.Add(openingsBelow1);
                                openingsBelow=true;
                            }
                        }
                    }
                    if (openingsBelow)
                    {
                        foreach (BaseOpening opening in objectCollList)
                        {
                            wall2.CutOutOpening(opening);
                        }
                    }
                }
                if (slabs!=null)
                {
                    foreach (IBaseObject slab in slabs)
                    {
                        var ceiling = (BaseCeiling)slab;
                        // Dormer walls get no ceiling clipping; break leaves the slab loop at the
                        // first slab.
                        if (wall2.IsDormerWall)
                        {
                            break;
                        }
                        wall2.ClipAgainstCeiling(ceiling.Solids);
                    }
                }
                // The flag is set when the volume differs by exact comparison and is never cleared
                // here. Example: 2.4 before and 2.1 after sets isClipped, and CollectWallsToClip
                // will then pick the wall every time.
                if (!wall2.isClipped&&wall2.GetVolume(null)!=volume)
                {
                    wall2.isClipped=true;
                }
            }
            catch (System.Exception ex)
            {
                // A failure is logged and the loop goes on with the next wall.
                Logging.Log(null, ex);
            }
            finally
            {
                environment.Document.ViewManInsert((BaseObject)wall2, false);
                // Each property implementing IAdditionalWallProperty is notified after every wall,
                // including a wall whose clipping failed.
                foreach (BaseProperties property in ((BaseObject)wall2).Properties)
                {
                    (property as IAdditionalWallProperty)?.AfterWallClipped();
                }
            }
        }
        // The lists stay null when roofs is null, hence the null-conditional disposal.
        solidCollList1?.ClearAndDispose();
        solidCollList2?.ClearAndDispose();
        solidCollList3?.ClearAndDispose();
        solidCollList4?.ClearAndDispose();
    }
    /// <summary>
    /// Intersects a newly added wall with its neighbours and rebuilds them. Interim walls are
    /// skipped. Dormer walls are not reset, so they keep their current geometry. Slab and roof
    /// clipping runs only when clippingOn is set.
    /// </summary>
    private static void AddWallIntersections(UpdateIntersectionArgs arg, BaseWall wall, bool doInternals, bool adjustItself, bool checkSlabsRoofs)
    {
        // The wall intersector and the layout intersector fill wallsIntersected with the walls
        // they touched. Bearers and strip foundations are not passed to the story's room handling.
        if (wall==null||wall.IsInterim)
        {
            return;
        }
        var environment=arg.Environment;
        var story=wall.ParentStory;
        if (!wall.IsDormerWall)
        {
            wall.Reset();
        }
        var wallsIntersected=new BaseObjectCollList();
        WallIntersector.AddOneWall(wall, ((BaseObject)wall).Foil, IntersectionMode.Always, doInternals, true, wallsIntersected, false);
        if (!(wall is BaseBearer)&&!(wall is BaseStripFoundation)&&story!=null)
        {
            story.AddNewWall(wall, wallsIntersected, adjustItself);
        }
        WallLayoutIntersector.AddOneWall(wall, ((BaseObject)wall).Foil, doInternals, false, false, wallsIntersected);
        WallLayoutIntersector.IntersectAll(((BaseObject)wall).Foil, wallsIntersected);
        // If no neighbour was reported, the wall itself still needs its inner segment data updated
        // and a rebuild.
        if (wallsIntersected.Count==0)
        {
            wallsIntersected.Add((IBaseObject)wall);
        }
        foreach (IBaseObject wallObject in wallsIntersected)
        {
            var wall1 = (BaseWall)wallObject;
            wall1.UpdateInnerSegmentData();
            wall1.Rebuild(false, false);
        }
        if (checkSlabsRoofs&&story!=null)
        {
            story.UpdateCeiling();
        }
        if (!AECManager.clippingOn)
        {
            return;
        }
        var objectsBK1=AECManager.PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, story, false);
        var objectsEx=environment.GetObjects(ObjectSearchScope.Document, (BaseObject)null, typeof (BaseRoof), true);
        // Walls found by the ceiling and roof passes are appended to the same list with AddUnique.
        // The clipped set is therefore the intersected walls plus the walls of the story reached
        // by a ceiling or roof, each once.
        AECManager.CollectWallsToClip(environment, ObjectSearchScope.GivenObject, (BaseObject)story, AECManager.ClipObjectType.Ceiling, objectsBK1, wallsIntersected);
        AECManager.CollectWallsToClip(environment, ObjectSearchScope.GivenObject, (BaseObject)story, AECManager.ClipObjectType.Roof, objectsEx, wallsIntersected);
        // Passing false skips the rebuild step in ClipWalls; the intersected walls were already
        // rebuilt in the loop above.
        AECManager.ClipWalls(arg, wallsIntersected, objectsBK1, objectsEx, false);
        var objectsBK2=environment.GetObjects(ObjectSearchScope.GivenObject, (BaseObject)story, typeof (BaseFloor));
        // After the walls are clipped, the story's floors are re-intersected, and then the story's
        // ceilings against the document's roofs.
        AECManager.UpdateCeilingIntersection(arg, objectsBK2, (BaseObjectCollList)null, (BaseObjectCollList)null, (BaseObjectCollList)null, (BaseObjectCollList)null, false, false);
        AECManager.PrivUpdateCeilingIntersections(arg, objectsBK1, (BaseObjectCollList)null, objectsEx, (BaseObjectCollList)null, false);
    }
    /// <summary>
    /// Slab and roof checks are turned off for group objects; neighbours are always allowed to
    /// adjust.
    /// </summary>
    private static void AddWallIntersections(UpdateIntersectionArgs arg, BaseWall wall, bool doInternals)
    {
        AECManager.AddWallIntersections(arg, wall, doInternals, true, !wall.IsGroupObject);
    }
    /// <summary>
    /// Returns early for dormer walls, interim walls, walls whose mode is AdjustItselfOnly, a null
    /// foil, or a foil that belongs to no story.
    /// </summary>
    private static void RemoveWallIntersections(UpdateIntersectionArgs arg, BaseWall wall, BFoil foil, bool checkSlabsRoofs)
    {
        if (wall==null||wall.IsDormerWall||wall.IsInterim||wall.IntersectionMode==IntersectionMode.AdjustItselfOnly||foil==null)
        {
            return;
        }
        var environment=arg.Environment;
        var storyFromFoil=AECManager.GetStoryFromFoil(((BaseObject)wall).Document, foil);
        if (storyFromFoil==null)
        {
            return;
        }
        var isUndoing=false;
        // isUndoing is set when the open undo entry has type 4. DeleteWall then receives false and
        // rooms are not rebuilt from wall sides.
        if (((BaseObject)wall).Document.DocUndoManager.CurrentEntry!=null&&((BaseObject)wall).Document.DocUndoManager.CurrentEntry.TheType==(UndoManager.UndoType)4)
        {
            isUndoing=true;
        }
        ArrayList clipSides=storyFromFoil.DeleteWall(wall, !isUndoing);
        var objectsEx=new BaseObjectCollList();
        // objectsEx collects the neighbours touched by the removal. It serves both as the segment
        // source for RestoreClipSideSegments and as the set of walls clipped at the end.
        WallIntersector.RemoveOneWallEx(wall, storyFromFoil.CurrentFoil, storyFromFoil, true, objectsEx);
        AECManager.RestoreClipSideSegments(clipSides, objectsEx);
        if (!(wall is BaseBearer)&&!(wall is BaseStripFoundation))
        {
            // Without returned clip sides, the method picks a fallback in order. For a non-room
            // wall with exactly one deleted room, it uses that room's segment side, or none if the
            // room has no segment. Otherwise it takes sides 0 and 2 of the first affected
            // neighbour, or failing that sides 0 and 2 of the removed wall. Example: no deleted
            // room and two neighbours give the sides of objectsEx[0].
            if (clipSides==null)
            {
                clipSides = new ArrayList();
                if (!wall.IsRoomWall()&&storyFromFoil.DeletedRooms.Count==1)
                {
                    var oneSegment = storyFromFoil.DeletedRooms[0].GetOneSegment();
                    if (oneSegment!=null)
                    {
                        clipSides.Add((object)oneSegment.WallSide);
                    }
                }
                else if (objectsEx.Count>0)
                {
                    clipSides.Add((object)((BaseWall)objectsEx[0]).WallSides[0]);
                    clipSides.Add((object)((BaseWall)objectsEx[0]).WallSides[2]);
                }
                else
                {
                    clipSides.Add((object)wall.WallSides[0]);
                    clipSides.Add((object)wall.WallSides[2]);
                }
            }
            if (!isUndoing)
            {
                storyFromFoil.BuildRoomsFromWallSides(wall, clipSides, false, checkSlabsRoofs);
            }
        }
        // The layout intersector uses the current foil of the wall's own story.
        WallLayoutIntersector.RemoveOneWall(wall, storyFromFoil.CurrentFoil, false, false, objectsEx);
        // The story's ceiling is updated whether or not clipping is on.
        storyFromFoil.UpdateCeiling();
        foreach (IBaseObject wallObject in objectsEx)
        {
            ((BaseWall)wallObject).UpdateInnerSegmentData();
        }
        if (!AECManager.clippingOn)
        {
            return;
        }
        var objectsBK1=AECManager.PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, storyFromFoil, true);
        var objectsEx1=environment.GetObjects(ObjectSearchScope.Document, (BaseObject)null, typeof (BaseRoof), true);
        AECManager.CollectWallsToClip(environment, ObjectSearchScope.GivenObject, (BaseObject)storyFromFoil, AECManager.ClipObjectType.Ceiling, objectsBK1, objectsEx);
        AECManager.CollectWallsToClip(environment, ObjectSearchScope.GivenObject, (BaseObject)storyFromFoil, AECManager.ClipObjectType.Roof, objectsEx1, objectsEx);
        // Passing true rebuilds each wall before clipping, unlike the add path. The roofs are also
        // passed on to the floor intersection update below.
        AECManager.ClipWalls(arg, objectsEx, objectsBK1, objectsEx1, true);
        var objectsBK2=environment.GetObjects(ObjectSearchScope.GivenObject, (BaseObject)storyFromFoil, typeof (BaseFloor));
        AECManager.UpdateCeilingIntersection(arg, objectsBK2, (BaseObjectCollList)null, (BaseObjectCollList)null, (BaseObjectCollList)null, objectsEx1, true, true);
    }
    /// <summary>
    /// Shorthand for the overload above with checkSlabsRoofs set to true.
    /// </summary>
    private static void RemoveWallIntersections(UpdateIntersectionArgs arg, BaseWall wall, BFoil foil)
    {
        AECManager.RemoveWallIntersections(arg, wall, foil, true);
    }
}
}
