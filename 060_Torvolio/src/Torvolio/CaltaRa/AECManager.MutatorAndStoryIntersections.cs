/*
 * Recomputes how building elements cut one another in 3D, and refreshes the objects that are
 * reshaped by mutators. Each clipping routine takes its input as object lists and roof solid lists
 * gathered by one of the two UpdateIntersection entry points. Each routine rebuilds or recomputes
 * its own elements and then subtracts or clips other elements' solids from them. The order of
 * calls matters, because later steps read solids that earlier steps have just rebuilt: walls read
 * ceiling solids, rooms read wall and ceiling solids, and claddings are chosen from the rooms.
 * Every routine returns at once when the static clippingOn flag is off, either directly or through
 * its entry point.
 */
namespace Torvolio.CaltaRa
{
    public sealed partial class AECManager
    {
        /// <summary>
        /// Refreshes the targets of one solid-subtraction mutator. It gathers its old targets,
        /// rebuilds the reference set, gathers the new targets, and rebuilds the affected objects
        /// inside one undoable mutation update. Mutators of any other type are ignored.
        /// </summary>
        private static void UpdateSubtractionElementsClipping(UpdateIntersectionArgs args, global::Torvolio.CyCore.IMutatorObject mutator)
        {
            // With clipping switched off, nothing is collected, rebuilt or recorded for undo.
            if (!clippingOn)
            {
                return;
            }

            // Only BaseSolidSubtraction mutators are handled; the 'as' cast yields null for every
            // other mutator type, and the method then leaves.
            global::Torvolio.CaltaRa.Elements.BaseSolidSubtraction solidSubtraction = mutator as global::Torvolio.CaltaRa.Elements.BaseSolidSubtraction;
            if (solidSubtraction == null)
            {
                return;
            }

            // The old targets must be captured before the references are removed, otherwise the
            // objects the mutator used to cut would be lost and never rebuilt.
            global::Torvolio.CyCore.Collections.BaseObjectCollList removedMutators = global::Torvolio.CyCore.Mutation.CollectMutatorTargets(solidSubtraction);
            // Clearing the references first lets AddRangeMutatorReferences below recompute them
            // from the subtraction's current geometry, so the later collection sees the new target
            // set.
            global::Torvolio.CyCore.Mutation.RemoveMutatorReferences(solidSubtraction);

            // This holds the subset of old targets that still report HasBeenMutated at this point,
            // with references removed and not yet re-added. Only these are rebuilt later. It stays
            // null when there were no old targets.
            global::Torvolio.CyCore.Collections.BaseObjectCollList mutatedMutators = null;
            if (removedMutators != null)
            {
                mutatedMutators = new global::Torvolio.CyCore.Collections.BaseObjectCollList(removedMutators.Count);
                foreach (global::Torvolio.CyCore.IBaseObject baseObject in removedMutators)
                {
                    global::Torvolio.CyCore.IMutatorTarget mutatorTarget = baseObject as global::Torvolio.CyCore.IMutatorTarget;
                    // Objects that are not IMutatorTarget, or that report no mutation, are left
                    // out. They still enter the combined target list below, so they take part in
                    // the undo record but are not rebuilt.
                    if (mutatorTarget != null && mutatorTarget.HasBeenMutated)
                    {
                        mutatedMutators.Add(mutatorTarget);
                    }
                }
            }

            // References are re-added before the second collection so that updatedMutators
            // reflects the subtraction's new reach.
            global::Torvolio.CyCore.Mutation.AddMutatorReferences(solidSubtraction);
            // Targets collected after re-adding include objects that the subtraction now touches
            // for the first time.
            global::Torvolio.CyCore.Collections.BaseObjectCollList updatedMutators = global::Torvolio.CyCore.Mutation.CollectMutatorTargets(solidSubtraction);

            // The count is only an upper bound used as list capacity and as an emptiness test.
            // Example: old targets {A, B} and new targets {B, C} give 4, while the merged list
            // ends with three entries.
            int updateCount = 0;
            if (removedMutators != null)
            {
                updateCount += removedMutators.Count;
            }
            if (updatedMutators != null)
            {
                updateCount += updatedMutators.Count;
            }
            // With neither old nor new targets, nothing changed, so no undo record is opened.
            if (updateCount == 0)
            {
                return;
            }

            // Old targets go in first. New targets are added only when not already present, so
            // every object appears once. In the {A, B} / {B, C} example the list becomes A, B, C.
            global::Torvolio.CyCore.Collections.BaseObjectCollList targets = new global::Torvolio.CyCore.Collections.BaseObjectCollList(updateCount);
            if (removedMutators != null)
            {
                targets.AddRange(removedMutators);
            }
            if (updatedMutators != null)
            {
                foreach (global::Torvolio.CyCore.IBaseObject baseObject in updatedMutators)
                {
                    // Contains is a linear scan, so the merge costs about old × new comparisons.
                    // This dedup keeps one object from being recorded twice for the same update.
                    if (!targets.Contains(baseObject))
                    {
                        targets.Add(baseObject);
                    }
                }
            }

            // The update is recorded as an automatic property update.
            global::Torvolio.CyCore.BaseObjectEventDescription eventDescription = global::Torvolio.CyCore.BaseObjectEventDescription.AutoUpdateProperty;
            // InitializeMutationUpdate must run before any target is rebuilt. The returned undo
            // list is handed back to FinalizeMutationUpdate, so the two calls must always be
            // paired around the rebuild loop.
            global::Torvolio.CyCore.Collections.BaseObjectCollList undo = solidSubtraction.Document.InitializeMutationUpdate(targets, eventDescription);

            // Only previously mutated old targets are rebuilt explicitly. Targets that appear only
            // in the new set are not rebuilt here.
            if (mutatedMutators != null)
            {
                foreach (global::Torvolio.CyCore.IBaseObject baseObject in mutatedMutators)
                {
                    global::Torvolio.CyCore.IMutatorTarget mutatorTarget = baseObject as global::Torvolio.CyCore.IMutatorTarget;
                    if (mutatorTarget != null)
                    {
                        // The element is rebuilt without the mutation it had before the references
                        // were reset.
                        mutatorTarget.RebuildForMutation();
                    }
                }
            }

            // This closes the update opened above with the same target list and undo data.
            solidSubtraction.Document.FinalizeMutationUpdate(targets, undo);
        }

        /// <summary>
        /// Reports whether the element's runtime type is registered in either static category
        /// table. The public table is searched first and the private one only as a fallback. A null
        /// element gives false.
        /// </summary>
        private static bool Is3D(global::Torvolio.CaltaRa.Elements.AECElement elem)
        {
            if (elem == null)
            {
                return false;
            }

            // GetType returns the concrete subclass, so the lookup matches on the most-derived
            // type of the element.
            System.Type type = elem.GetType();

            // A found category in the public table ends the search; the private table is never
            // consulted in that case.
            global::Torvolio.CyCore.BaseObjectCategory category = categories.FindCategoryByType(type);
            if (category == null)
            {
                // The result is true only if either table knows the type; no other property of the
                // element is inspected.
                category = privateCategories.FindCategoryByType(type);
            }

            return category != null;
        }

        /// <summary>
        /// Rebuilds each ceiling's solid geometry and clips it against chimney clipping solids, the
        /// given roof solids, and the solids of every bearer among the walls, in that order. Each
        /// ceiling is taken out of the view manager while its geometry changes and put back
        /// afterwards.
        /// </summary>
        private static void UpdateCeilingIntersection(UpdateIntersectionArgs args, global::Torvolio.CyCore.Collections.BaseObjectCollList allWalls, global::Torvolio.CyCore.Collections.BaseObjectCollList allCeilings, global::Torvolio.CyCore.Collections.BaseObjectCollList allChimneyElements, global::Torvolio.CySolid.Collections.SolidCollList roofSolids)
        {
            // A null or empty ceiling list ends the method before a progress sequence is started,
            // so no empty progress step is shown.
            if ((allCeilings == null) || (allCeilings.Count == 0))
            {
                return;
            }

            global::Torvolio.CyCore.BaseObject baseObj;
            // The progress sequence is sized to the ceiling count, and ProgressNextElement is
            // called once per non-null ceiling below.
            args.ProgressNewSequence(ProgressTextType.ClippingElement, Torvolio.CaltaRa.Resources.Strings.strCeilings, allCeilings.Count);

            // The chimney solids are gathered once and reused for every ceiling. The list stays
            // null when there are no chimneys, and then the chimney clip is skipped.
            global::Torvolio.CySolid.Collections.SolidCollList chimneys = null;
            if ((allChimneyElements != null) && (allChimneyElements.Count > 0))
            {
                chimneys = new global::Torvolio.CySolid.Collections.SolidCollList(allChimneyElements.Count);
                foreach (global::Torvolio.CyCore.IBaseObject foilObject in allChimneyElements)
                {
                    baseObj = (global::Torvolio.CyCore.BaseObject)foilObject;
                    Torvolio.CySolid.Solid solid = ((global::Torvolio.CaltaRa.Elements.BaseChimney)baseObj).ClippingSolid;
                    // Non-computable chimney solids are disposed at once and left out, so clipping
                    // never sees them. Any computable ones are disposed together at the end
                    // through ClearAndDispose.
                    if (!solid.IsComputable)
                    {
                        solid.Dispose();
                        continue;
                    }

                    chimneys.Add(solid);
                }
            }

            // The hard cast throws on a non-ceiling entry, so the list is expected to contain only
            // BaseCeiling objects. The null test only filters null entries.
            foreach (global::Torvolio.CyCore.IBaseObject foilObject in allCeilings)
            {
                global::Torvolio.CaltaRa.Elements.BaseCeiling ceiling = (global::Torvolio.CaltaRa.Elements.BaseCeiling)foilObject;
                if (ceiling != null)
                {
                    args.ProgressNextElement();
                    // The ceiling is removed from the view manager before its geometry is
                    // replaced. The finally block guarantees it is inserted again, even when
                    // construction or clipping throws.
                    args.Document.ViewManRemove(ceiling, false);
                    // A failure on one ceiling is logged and the loop continues, so one bad
                    // ceiling does not stop the others from being clipped.
                    try
                    {
                        // The geometry is rebuilt from scratch before clipping, so clips from an
                        // earlier run do not add up.
                        ceiling.ConstructSolidGeometry();

                        // Clip order: chimneys first, then roof solids, then bearer walls. Each
                        // ClipAgainstSolids call works on the result of the previous one.
                        if (chimneys != null)
                        {                         
                            ceiling.ClipAgainstSolids(chimneys);
                        }

                        if (roofSolids != null)
                        {
                            ceiling.ClipAgainstSolids(roofSolids);
                        }

                        // Only bearer walls cut ceilings. Ordinary walls are skipped here and are
                        // themselves clipped against ceilings in UpdateWallIntersection instead.
                        if (allWalls != null)
                        {
                            foreach (global::Torvolio.CyCore.IBaseObject wallObject in allWalls)
                            {
                                global::Torvolio.CaltaRa.Elements.BaseWall wall = (global::Torvolio.CaltaRa.Elements.BaseWall)wallObject;
                                // The 'is' test lets the whole wall list be passed in unfiltered.
                                // Example: of walls {outer wall, bearer, inner wall} only the
                                // bearer's Solids clip the ceiling.
                                if (wall is Torvolio.CaltaRa.Elements.BaseBearer)
                                {
                                    ceiling.ClipAgainstSolids(wall.Solids);
                                }
                            }
                        }
                    }
                    catch (System.Exception ex)
                    {
                        // The exception is logged without a context object and swallowed.
                        Torvolio.PrilaZo.Logging.Log(null, ex);
                    }
                    finally
                    {
                        // Reinsertion runs on both the success and the failure path, so the
                        // ceiling stays visible with whatever geometry it reached.
                        args.Document.ViewManInsert(ceiling, false);
                    }
                }
            }

            // The chimney solids gathered here are disposed once all ceilings are done. The roof
            // solids and wall solids passed in are not disposed by this method.
            if (chimneys != null)
            {
                chimneys.ClearAndDispose();
            }
        }

        /// <summary>
        /// Clips walls in three passes over the same list. First, non-dormer walls are rebuilt and
        /// clipped against every ceiling's solids. Second, each wall is clipped against one roof
        /// solid list picked by its kind. Third, openings that overlap the wall's story are cut
        /// out.
        /// </summary>
        private static void UpdateWallIntersection(UpdateIntersectionArgs args, global::Torvolio.CyCore.Collections.BaseObjectCollList allWalls, global::Torvolio.CyCore.Collections.BaseObjectCollList allCeilings, global::Torvolio.CySolid.Collections.SolidCollList innerRoofSolids, global::Torvolio.CySolid.Collections.SolidCollList outerRoofSolids, global::Torvolio.CySolid.Collections.SolidCollList stoneRoofSolids, global::Torvolio.CySolid.Collections.SolidCollList dormerSolids)
        {
            // A null or empty wall list ends the method before any progress is reported.
            if ((allWalls == null) || (allWalls.Count == 0))
            {
                return;
            }

            args.ProgressNewSequence(ProgressTextType.ClippingElement, Torvolio.CaltaRa.Resources.Strings.strWallPlural, allWalls.Count);

            // Progress advances once per wall in the first pass only. The second and third passes
            // report no progress.
            foreach (global::Torvolio.CyCore.IBaseObject wallObject in allWalls)
            {
                global::Torvolio.CaltaRa.Elements.BaseWall wall = (global::Torvolio.CaltaRa.Elements.BaseWall)wallObject;
                args.ProgressNextElement();

                // Dormer walls are neither rebuilt nor clipped against ceilings. They are only
                // clipped against roof solids in the second pass.
                if (wall.IsDormerWall)
                {
                    continue;
                }

                // Rebuild resets the wall's solids before clipping, so ceiling and roof clips
                // always start from fresh geometry.
                wall.Rebuild(false, false);

                // Each wall is clipped against the solids of every ceiling in the list, with no
                // check of story or position here. The 'as' cast quietly skips non-ceiling
                // entries.
                if (allCeilings != null)
                {
                    foreach (global::Torvolio.CyCore.IBaseObject foilObject in allCeilings)
                    {
                        global::Torvolio.CaltaRa.Elements.BaseCeiling ceiling = ((global::Torvolio.CyCore.BaseObject)foilObject) as global::Torvolio.CaltaRa.Elements.BaseCeiling;
                        if (ceiling != null)
                        {
                            wall.ClipAgainstCeiling(ceiling.Solids);
                        }
                    }
                }
            }

            // The roof pass runs only after every wall has had its ceiling clips. Each wall's roof
            // clip therefore works on solids already cut by ceilings.
            foreach (global::Torvolio.CyCore.IBaseObject wallObject in allWalls)
            {
                global::Torvolio.CaltaRa.Elements.BaseWall wall = (global::Torvolio.CaltaRa.Elements.BaseWall)wallObject;

                // Dormer walls are first cut by the dormer solids, then, unless excluded below, by
                // the outer roof solid list.
                if (wall.IsDormerWall)
                {
                    if (dormerSolids != null)
                    {
                        wall.ClipAgainstRoofSolids(dormerSolids);
                    }

                    // The outer roof clip is on by default and is switched off for one case only.
                    bool clipAgainstRoof = true;

                    global::Torvolio.CaltaRa.Elements.BaseDormer dormer = wall.Parent as global::Torvolio.CaltaRa.Elements.BaseDormer;
                    // The one exception: the wall is its dormer's front-section wall, matched by
                    // GUID, and that front is supported on the ceiling. Such a wall skips the
                    // outer roof clip. The wall must be a direct child of a BaseDormer for this
                    // test to apply.
                    if ((dormer != null) && (dormer.DormerProperties.SecFront.WallInfo.WallGuid == wall.ObjectGuid) && (dormer.DormerProperties.SecFront.WallInfo.SupportingPointType == global::Torvolio.CaltaRa.Elements.Roof.eSupportingPoint.OnCeiling))
                    {
                        clipAgainstRoof = false;
                    }

                    if ((outerRoofSolids != null) && clipAgainstRoof)
                    {
                        wall.ClipAgainstRoofSolids(outerRoofSolids);
                    }
                }
                else if (wall.IsInnerWall())
                {
                    // Walls that report IsInnerWall use the innerRoofSolids list. Walls that are
                    // neither dormer nor inner walls fall through to stoneRoofSolids.
                    if (innerRoofSolids != null)
                    {
                        wall.ClipAgainstRoofSolids(innerRoofSolids);
                    }
                }
                else
                {
                    // Every remaining wall is clipped against stoneRoofSolids, when that list
                    // exists.
                    if (stoneRoofSolids != null)
                    {
                        wall.ClipAgainstRoofSolids(stoneRoofSolids);
                    }
                }
            }

            // Openings are cut last, after every ceiling and roof clip, so the cut is applied to
            // the final wall solids.
            foreach (global::Torvolio.CyCore.IBaseObject wallObject in allWalls)
            {
                global::Torvolio.CaltaRa.Elements.BaseWall wall = (global::Torvolio.CaltaRa.Elements.BaseWall)wallObject;
                foreach (global::Torvolio.CaltaRa.Elements.BaseOpening opening in wall.Openings)
                {
                    // Only openings for which OpeningOverlapsStory returns true for the wall's
                    // foil are cut out; any others are left as they are.
                    if (OpeningOverlapsStory(opening, wall.Foil))
                    {
                        wall.CutOutOpening(opening);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds each room's volume solid and subtracts from it the given wall solids, chimney
        /// solids, same-story ceiling clip solids, roof solids, and finally the room's own inner
        /// walls. The room fires a changed event only when its volume actually changed.
        /// </summary>
        private static void UpdateRoomIntersection(UpdateIntersectionArgs args, global::Torvolio.CyCore.Collections.BaseObjectCollList allRooms, global::Torvolio.CyCore.Collections.BaseObjectCollList allWalls, global::Torvolio.CyCore.Collections.BaseObjectCollList allCeilings, global::Torvolio.CyCore.Collections.BaseObjectCollList allChimneyElements, global::Torvolio.CySolid.Collections.SolidCollList roofSolids)
        {
            if ((allRooms == null) || (allRooms.Count == 0))
            {
                return;
            }

            args.ProgressNewSequence(ProgressTextType.ClippingElement, Torvolio.CaltaRa.Resources.Strings.strRoomPlural, allRooms.Count);

            // Both lists are built once, before the room loop, and shared by every room.
            global::Torvolio.CySolid.Collections.SolidCollList wallSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList chimneySolids = null;

            // Every solid of every given wall is added, with no filter by type, computability or
            // volume. The filtered inner-wall list is built per room further down.
            if ((allWalls != null) && (allWalls.Count > 0))
            {
                wallSolids = new global::Torvolio.CySolid.Collections.SolidCollList();
                foreach (global::Torvolio.CyCore.IBaseObject foilObject in allWalls)
                {
                    global::Torvolio.CaltaRa.Elements.BaseWall wall = (global::Torvolio.CaltaRa.Elements.BaseWall)foilObject;
                    wallSolids.AddRange(wall.Solids);
                }
            }

            // Chimney solids are collected the same way as for ceilings. Non-computable ones are
            // disposed and skipped, and the rest are disposed after the loop.
            if ((allChimneyElements != null) && (allChimneyElements.Count > 0))
            {
                chimneySolids = new global::Torvolio.CySolid.Collections.SolidCollList(allChimneyElements.Count);
                foreach (global::Torvolio.CyCore.IBaseObject foilObject in allChimneyElements)
                {
                    global::Torvolio.CyCore.BaseObject baseObj = (global::Torvolio.CyCore.BaseObject)foilObject;
                    Torvolio.CySolid.Solid solid = ((global::Torvolio.CaltaRa.Elements.BaseChimney)baseObj).ClippingSolid;
                    if (!solid.IsComputable)
                    {
                        solid.Dispose();
                        continue;
                    }

                    chimneySolids.Add(solid);
                }
            }

            // Each room runs in its own try, so an exception in one room is logged and the
            // remaining rooms are still processed.
            foreach (global::Torvolio.CyCore.IBaseObject foilObject in allRooms)
            {
                global::Torvolio.CaltaRa.Model.BRoom room = (global::Torvolio.CaltaRa.Model.BRoom)foilObject;
                try
                {
                    args.ProgressNextElement();

                    // The previous volume is taken before the solid is rebuilt. A room with no
                    // solid yet counts as volume 0.0, so its first build with any real volume
                    // fires the changed event.
                    double volumeBefore = 0.0;
                    if (room.VolumeSolid != null)
                    {
                        volumeBefore = room.VolumeSolid.Volume();
                    }

                    // The volume solid is recreated before any subtraction, so the subtractions
                    // below do not pile up across runs.
                    room.CreateVolumeSolid();

                    // The room's story is used to pick out the ceilings that belong to the same
                    // story as the room.
                    global::Torvolio.CaltaRa.Model.BStory story = GetStoryFromFoil(room.Document, room.Foil);

                    global::Torvolio.CySolid.Collections.SolidCollList ceilingSolids = null;
                    // Ceilings are searched with the story as the given object. They are checked
                    // again against the story below, and only ceilings with a ClipSolid are used.
                    foreach (global::Torvolio.CyCore.IBaseObject foilObject2 in args.Environment.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.GivenObject, story, typeof(global::Torvolio.CaltaRa.Elements.BaseCeiling)))
                    {
                        global::Torvolio.CaltaRa.Elements.BaseCeiling ceiling = (global::Torvolio.CaltaRa.Elements.BaseCeiling)foilObject2;
                        // A ceiling counts only when its own foil resolves to the same story
                        // object as the room, by reference equality, and it has a ClipSolid to
                        // subtract.
                        if ((GetStoryFromFoil(ceiling.Document, ceiling.Foil) == story) && (ceiling.ClipSolid != null))
                        {
                            if (ceilingSolids == null)
                            {
                                // The list is created lazily on the first matching ceiling, sized
                                // by the full ceiling count passed in.
                                ceilingSolids = new global::Torvolio.CySolid.Collections.SolidCollList(allCeilings.Count);
                            }

                            ceilingSolids.Add(ceiling.ClipSolid);
                        }
                    }

                    // Subtraction order is walls, chimneys, ceilings, roof, then inner walls. Each
                    // step removes material from the volume left by the previous ones.
                    if (wallSolids != null)
                    {
                        room.VolumeSolid.SubtractSolids(wallSolids);
                    }

                    if (chimneySolids != null)
                    {
                        room.VolumeSolid.SubtractSolids(chimneySolids);
                    }

                    if (ceilingSolids != null)
                    {
                        room.VolumeSolid.SubtractSolids(ceilingSolids);
                    }

                    // Unlike the other lists, an empty roof list is skipped explicitly as well as
                    // a null one.
                    if ((roofSolids != null) && (roofSolids.Count > 0))
                    {
                        room.VolumeSolid.SubtractSolids(roofSolids);
                    }

                    // These are the walls found inside the room itself, with bearers,
                    // room-dividing walls and dormer walls left out, since those are handled
                    // elsewhere or not subtracted.
                    global::Torvolio.CySolid.Collections.SolidCollList innerWallSolids = null;
                    // The trailing true is passed to GetObjects for the room search; the walls
                    // returned are filtered again below.
                    foreach (global::Torvolio.CyCore.IBaseObject foilObject2 in args.Environment.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.GivenObject, room, typeof(global::Torvolio.CaltaRa.Elements.BaseWall), true))
                    {
                        global::Torvolio.CaltaRa.Elements.BaseWall wall = foilObject2 as global::Torvolio.CaltaRa.Elements.BaseWall;

                        // Null entries, bearers, DivideRoomWall instances and dormer walls are all
                        // skipped.
                        if ((wall == null) || (wall is global::Torvolio.CaltaRa.Elements.BaseBearer) || (wall is global::Torvolio.CaltaRa.Elements.DivideRoomWall) || (wall.IsDormerWall))
                        {
                            continue;
                        }

                        foreach (global::Torvolio.CySolid.Solid solid in wall.Solids)
                        {
                            if (!solid.IsComputable)
                            {
                                continue;
                            }

                            // Solids with an absolute volume within 1e-5 are skipped. Example: a
                            // wall solid clipped down to 0.000003 is left out, while one of 0.0002
                            // is subtracted.
                            if (Torvolio.CyMath.Util.NearZero(solid.Volume(), 1e-5))
                            {
                                continue;
                            }
                            if (innerWallSolids == null)
                            {
                                innerWallSolids = new global::Torvolio.CySolid.Collections.SolidCollList();
                            }

                            innerWallSolids.Add(solid);
                        }
                    }

                    if (innerWallSolids != null)
                    {
                        room.VolumeSolid.SubtractSolids(innerWallSolids);
                    }

                    // The final volume is compared to the one taken before the rebuild.
                    double volumeAfter = room.VolumeSolid.Volume();
                    // NearEqual uses its default tolerance. Example: 42.0 before and 38.5 after
                    // fires the event, while identical volumes leave listeners untouched.
                    if (!Torvolio.CyMath.Util.NearEqual(volumeBefore, volumeAfter))
                    {
                        room.FireChangedEvent(false);
                    }
                }
                catch (System.Exception ex)
                {
                    // Failures are logged and swallowed; the room keeps whatever volume solid it
                    // had reached.
                    Torvolio.PrilaZo.Logging.Log(null, ex);
                }
            }

            // Only the chimney list is disposed here. The wall and roof lists are left for their
            // owners.
            if (chimneySolids != null)
            {
                chimneySolids.ClearAndDispose();
            }
        }

        /// <summary>
        /// Rebuilds each internal cladding and clips it against chimneys, same-story ceilings, the
        /// inner roof bottom, and the inner roof solids, then cuts every roof window out of it. The
        /// cladding is removed from the view manager while this happens.
        /// </summary>
        private static void UpdateInternalCladdingIntersection(UpdateIntersectionArgs args, global::Torvolio.CyCore.Collections.BaseObjectCollList allCladdings, global::Torvolio.CyCore.Collections.BaseObjectCollList allCeilings, global::Torvolio.CyCore.Collections.BaseObjectCollList allRoofWindows, global::Torvolio.CyCore.Collections.BaseObjectCollList allRooms, global::Torvolio.CyCore.Collections.BaseObjectCollList allChimney, global::Torvolio.CySolid.Collections.SolidCollList innerRoofSolids, global::Torvolio.CySolid.Collections.SolidCollList innerRoofBottom)
        {
            // A null or empty cladding list ends the method before any progress is reported.
            if ((allCladdings == null) || (allCladdings.Count == 0))
            {
                return;
            }

            // When rooms, ceilings, inner roof solids and roof windows are all null, the method
            // returns without rebuilding any cladding. Null here means 'not given'; an empty list
            // does not trigger this exit.
            if ((allRooms == null) && (allCeilings == null) && (innerRoofSolids == null) && (allRoofWindows == null))
            {
                return;
            }

            // Progress is sized to the cladding count and advanced once per cladding.
            args.ProgressNewSequence(ProgressTextType.ClippingElement, Torvolio.CaltaRa.Resources.Strings.strInternalCladding, allCladdings.Count);

            // Chimney clipping solids are built once for all claddings. Non-computable ones are
            // disposed immediately, and the list is disposed after the loop.
            global::Torvolio.CySolid.Collections.SolidCollList chimneySolids = null;
            if ((allChimney != null) && (allChimney.Count > 0))
            {
                chimneySolids = new global::Torvolio.CySolid.Collections.SolidCollList(allChimney.Count);
                foreach (global::Torvolio.CyCore.IBaseObject foilObject in allChimney)
                {
                    global::Torvolio.CyCore.BaseObject baseObj = (global::Torvolio.CyCore.BaseObject)foilObject;
                    Torvolio.CySolid.Solid solid = ((global::Torvolio.CaltaRa.Elements.BaseChimney)baseObj).ClippingSolid;
                    if (!solid.IsComputable)
                    {
                        solid.Dispose();
                        continue;
                    }

                    chimneySolids.Add(solid);
                }
            }

            // The hard cast expects every entry to be a BaseInternalCladding.
            foreach (global::Torvolio.CyCore.IBaseObject foilObject in allCladdings)
            {
                global::Torvolio.CaltaRa.Elements.BaseInternalCladding cladding = (global::Torvolio.CaltaRa.Elements.BaseInternalCladding)foilObject;
                args.ProgressNextElement();
                // Remove and insert are paired through the finally block below, so a failed clip
                // still leaves the cladding in the view manager.
                args.Document.ViewManRemove(cladding, false);

                try
                {
                    cladding.ConstructSolidGeometry();

                    // Ceilings are filtered per cladding by story, the same way as for rooms, so
                    // each cladding only sees ceilings on its own story.
                    global::Torvolio.CySolid.Collections.SolidCollList ceilingSolids = null;
                    if ((allCeilings != null) && (allCeilings.Count > 0))
                    {
                        // The cladding's story is resolved once, then compared by reference with
                        // each ceiling's story.
                        global::Torvolio.CaltaRa.Model.BStory story = GetStoryFromFoil(cladding.Document, cladding.Foil);
                        foreach (global::Torvolio.CyCore.IBaseObject foilObject2 in allCeilings)
                        {
                            global::Torvolio.CaltaRa.Elements.BaseCeiling ceiling = (global::Torvolio.CaltaRa.Elements.BaseCeiling)foilObject2;
                            // Only ceilings on the same story that have a ClipSolid are used.
                            if ((GetStoryFromFoil(ceiling.Document, ceiling.Foil) == story) && (ceiling.ClipSolid != null))
                            {
                                if (ceilingSolids == null)
                                {
                                    ceilingSolids = new global::Torvolio.CySolid.Collections.SolidCollList(allCeilings.Count);
                                }

                                ceilingSolids.Add(ceiling.ClipSolid);
                            }
                        }
                    }

                    // Clip order: chimneys, ceilings, innerRoofBottom, innerRoofSolids, then roof
                    // window cut-outs, each acting on the result of the previous step.
                    if (chimneySolids != null)
                    {
                        cladding.ClipAgainstSolids(chimneySolids);
                    }

                    if (ceilingSolids != null)
                    {
                        cladding.ClipAgainstSolids(ceilingSolids);
                    }

                    if (innerRoofBottom != null)
                    {
                        cladding.ClipAgainstSolids(innerRoofBottom);
                    }

                    if (innerRoofSolids != null)
                    {
                        cladding.ClipAgainstSolids(innerRoofSolids);
                    }

                    // Every roof window in the list is cut from every cladding, with no story or
                    // position filter here.
                    if (allRoofWindows != null)
                    {
                        foreach (global::Torvolio.CyCore.IBaseObject foilObject2 in allRoofWindows)
                        {
                            global::Torvolio.CaltaRa.Elements.BaseRoofWindow roofWindow = (global::Torvolio.CaltaRa.Elements.BaseRoofWindow)foilObject2;
                            cladding.CutOutOpening(roofWindow);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    // Failures are logged and the loop moves on to the next cladding.
                    Torvolio.PrilaZo.Logging.Log(null, ex);
                }
                finally
                {
                    // The cladding is put back into the view manager whether or not clipping
                    // succeeded.
                    args.Document.ViewManInsert(cladding, false);
                }
            }

            // The chimney solids built above are released once all claddings are done.
            if (chimneySolids != null)
            {
                chimneySolids.ClearAndDispose();
            }
        }

        /// <summary>
        /// Clips each floor against bearer and support solids, chimney solids, the room's own inner
        /// walls and the roof solids. The floor's contour is first adjusted to its openings. Floors
        /// without solids are skipped.
        /// </summary>
        private static void UpdateFloorIntersection(UpdateIntersectionArgs args, global::Torvolio.CyCore.Collections.BaseObjectCollList allFloors, global::Torvolio.CyCore.Collections.BaseObjectCollList allWalls, global::Torvolio.CyCore.Collections.BaseObjectCollList allChimneyElements, global::Torvolio.CyCore.Collections.BaseObjectCollList allSupports, global::Torvolio.CySolid.Collections.SolidCollList roofSolids)
        {
            if ((allFloors == null) || (allFloors.Count == 0))
            {
                return;
            }

            args.ProgressNewSequence(ProgressTextType.ClippingElement, Torvolio.CaltaRa.Resources.Strings.strFloorPlural, allFloors.Count);

            // Despite its name, bearerSolids collects both bearer wall solids and support solids.
            // Both lists start null and are created on first use.
            global::Torvolio.CySolid.Collections.SolidCollList bearerSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList chimneySolids = null;

            // Only entries that are BaseBearer contribute. Example: given {bearer, outer wall},
            // only the bearer's Solids are added.
            if ((allWalls != null) && (allWalls.Count > 0))
            {
                foreach (global::Torvolio.CyCore.IBaseObject foilObject in allWalls)
                {
                    global::Torvolio.CaltaRa.Elements.BaseWall wall = (global::Torvolio.CaltaRa.Elements.BaseWall)foilObject;
                    if (wall is global::Torvolio.CaltaRa.Elements.BaseBearer)
                    {
                        if (bearerSolids == null)
                        {
                            bearerSolids = new global::Torvolio.CySolid.Collections.SolidCollList();
                        }

                        bearerSolids.AddRange(wall.Solids);
                    }
                }
            }

            // Chimney solids follow the same rule as elsewhere. Non-computable ones are disposed
            // and skipped, and the list is disposed at the end.
            if ((allChimneyElements != null) && (allChimneyElements.Count > 0))
            {
                foreach (global::Torvolio.CyCore.IBaseObject foilObject in allChimneyElements)
                {
                    global::Torvolio.CyCore.BaseObject baseObj = (global::Torvolio.CyCore.BaseObject)foilObject;
                    Torvolio.CySolid.Solid solid = ((global::Torvolio.CaltaRa.Elements.BaseChimney)baseObj).ClippingSolid;
                    if (!solid.IsComputable)
                    {
                        solid.Dispose();
                        continue;
                    }

                    if (chimneySolids == null)
                    {
                        chimneySolids = new global::Torvolio.CySolid.Collections.SolidCollList();
                    }

                    chimneySolids.Add(solid);
                }
            }

            // Every support's solids go into the same list as the bearers, so floors are clipped
            // by both in one call.
            if ((allSupports != null) && (allSupports.Count > 0))
            {
                foreach (global::Torvolio.CyCore.IBaseObject foilObject in allSupports)
                {
                    global::Torvolio.CaltaRa.Elements.BaseSupport support = (global::Torvolio.CaltaRa.Elements.BaseSupport)foilObject;
                    if (bearerSolids == null)
                    {
                        bearerSolids = new global::Torvolio.CySolid.Collections.SolidCollList();
                    }

                    bearerSolids.AddRange(support.Solids);
                }
            }


            // The hard cast throws on a non-floor entry. The null test only catches null entries.
            foreach (global::Torvolio.CyCore.IBaseObject foilObject in allFloors)
            {
                global::Torvolio.CaltaRa.Elements.BaseFloor floor = (global::Torvolio.CaltaRa.Elements.BaseFloor)foilObject;
                // A floor with null or empty Solids is skipped before progress is advanced. Such
                // floors are neither reported in progress nor removed from the view manager.
                if ((floor == null) || (floor.Solids == null) || (floor.Solids.Count == 0))
                {
                    continue;
                }

                // Progress advances only for floors that are actually processed.
                args.ProgressNextElement();
                args.Document.ViewManRemove(floor, false);

                try
                {
                    // The room walls are filtered with the same rules used for rooms: no bearers,
                    // no room dividers, no dormer walls, no non-computable solids, and no solids
                    // within 1e-5 volume.
                    global::Torvolio.CySolid.Collections.SolidCollList roomWallSolids = null;
                    // The walls are searched through the floor's Room as the given object.
                    foreach (global::Torvolio.CyCore.IBaseObject foilObject2 in args.Environment.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.GivenObject, floor.Room, typeof(global::Torvolio.CaltaRa.Elements.BaseWall), true))
                    {
                        global::Torvolio.CaltaRa.Elements.BaseWall wall = foilObject2 as global::Torvolio.CaltaRa.Elements.BaseWall;

                        if ((wall == null) || (wall is global::Torvolio.CaltaRa.Elements.BaseBearer) || (wall is global::Torvolio.CaltaRa.Elements.DivideRoomWall) || (wall.IsDormerWall))
                        {
                            continue;
                        }

                        foreach (global::Torvolio.CySolid.Solid solid in wall.Solids)
                        {
                            if (!solid.IsComputable)
                            {
                                continue;
                            }

                            if (Torvolio.CyMath.Util.NearZero(solid.Volume(), 1e-5))
                            {
                                continue;
                            }
                            if (roomWallSolids == null)
                            {
                                roomWallSolids = new global::Torvolio.CySolid.Collections.SolidCollList();
                            }

                            roomWallSolids.Add(solid);
                        }
                    }

                    // The contour is adjusted to the openings before any clipping, so clipping
                    // works on the adjusted outline.
                    floor.AdjustContourToOpenings(true, null);

                    // Clip order: bearers and supports, chimneys, room walls, then roof, each
                    // acting on the result of the previous clip.
                    if (bearerSolids != null)
                    {
                        floor.ClipAgainstSolids(bearerSolids);
                    }

                    if (chimneySolids != null)
                    {
                        floor.ClipAgainstSolids(chimneySolids);
                    }

                    if (roomWallSolids != null)
                    {
                        floor.ClipAgainstSolids(roomWallSolids);
                    }

                    // A null or empty roof list skips the roof clip.
                    if ((roofSolids != null) && (roofSolids.Count > 0))
                    {
                        floor.ClipAgainstSolids(roofSolids);
                    }
                }
                catch (System.Exception ex)
                {
                    Torvolio.PrilaZo.Logging.Log(null, ex);
                }
                finally
                {
                    // The floor is reinserted into the view manager even if an exception was
                    // logged above.
                    args.Document.ViewManInsert(floor, false);
                }
            }

            if (chimneySolids != null)
            {
                chimneySolids.ClearAndDispose();
            }
        }

        /// <summary>
        /// Runs a full clipping update for one story, or for the whole document when forStory is
        /// null. Roofs, dormers, roof windows and chimneys are always gathered from the whole
        /// document. All element lists are then passed to the clipping routines in a fixed order,
        /// mutator references for floors and claddings are refreshed, and every gathered object has
        /// DoMutation applied.
        /// </summary>
        private static void UpdateIntersection(UpdateIntersectionArgs args, global::Torvolio.CaltaRa.Model.BStory forStory)
        {
            // With clipping off, no lists are gathered and no mutation is applied.
            if (!clippingOn)
            {
                return;
            }

            // These four lists use document scope regardless of forStory, so elements on one story
            // can still be cut by roofs, dormers, windows and chimneys from any story.
            global::Torvolio.CaltaRa.Model.BEnvironment env = args.Environment;
            global::Torvolio.CyCore.Collections.BaseObjectCollList roofsInDoc = env.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, null, typeof(global::Torvolio.CaltaRa.Elements.BaseRoof), true);
            global::Torvolio.CyCore.Collections.BaseObjectCollList dormersInDoc = env.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, null, typeof(global::Torvolio.CaltaRa.Elements.BaseDormer), true);
            global::Torvolio.CyCore.Collections.BaseObjectCollList roofWindowsInDoc = env.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, null, typeof(global::Torvolio.CaltaRa.Elements.BaseRoofWindow));
            global::Torvolio.CyCore.Collections.BaseObjectCollList chimneyInDoc = env.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, null, typeof(global::Torvolio.CaltaRa.Elements.BaseChimney));

            // GivenObject scope restricts the search to forStory. A null story switches every
            // later search to the whole document.
            global::Torvolio.CaltaRa.Model.ObjectSearchScope searchScope = global::Torvolio.CaltaRa.Model.ObjectSearchScope.GivenObject;
            if (forStory == null)
            {
                searchScope = global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document;
            }

            // Walls are searched with the trailing flag set to true; floors, bearers, supports and
            // rooms use the shorter overload.
            global::Torvolio.CyCore.Collections.BaseObjectCollList allWalls = env.GetObjects(searchScope, forStory, typeof(global::Torvolio.CaltaRa.Elements.BaseWall), true);
            // Ceilings come from PrivGetCeilingsCollList rather than a plain GetObjects call.
            global::Torvolio.CyCore.Collections.BaseObjectCollList allCeilings = PrivGetCeilingsCollList(env, searchScope, forStory, true);
            global::Torvolio.CyCore.Collections.BaseObjectCollList allFloors = env.GetObjects(searchScope, forStory, typeof(global::Torvolio.CaltaRa.Elements.BaseFloor));
            global::Torvolio.CyCore.Collections.BaseObjectCollList allBearers = env.GetObjects(searchScope, forStory, typeof(global::Torvolio.CaltaRa.Elements.BaseBearer));
            global::Torvolio.CyCore.Collections.BaseObjectCollList allSupports = env.GetObjects(searchScope, forStory, typeof(global::Torvolio.CaltaRa.Elements.BaseSupport));
            global::Torvolio.CyCore.Collections.BaseObjectCollList allRooms = env.GetObjects(searchScope, forStory, typeof(global::Torvolio.CaltaRa.Model.BRoom));

            // The routines run in this fixed order, walls, ceilings, floors, bearers, supports,
            // rooms, and later elements can read solids updated by earlier ones.
            ClipWalls(args, allWalls, allCeilings, roofsInDoc, true);
            PrivUpdateCeilingIntersections(args, allCeilings, null, roofsInDoc, chimneyInDoc, true);
            UpdateCeilingIntersection(args, allFloors, allBearers, chimneyInDoc, allSupports, roofsInDoc, true, true);
            ClipBearersAgainstRoofs(args, allBearers, roofsInDoc, true);
            UpdateSupportIntersection(args, allSupports, roofsInDoc, allCeilings, true);
            ClipRoom(args, allRooms, allCeilings, roofsInDoc, allSupports, chimneyInDoc, true);

            // The claddings are derived from the rooms gathered above, so they follow the same
            // story scope.
            global::Torvolio.CyCore.Collections.BaseObjectCollList allRoomCladdings = GetInternalCladdings(env, allRooms);
            ClipInternalCladding(args, allRoomCladdings, allCeilings, roofWindowsInDoc, chimneyInDoc, allSupports, roofsInDoc, true);

            global::Torvolio.CyCore.Collections.BaseObjectCollList allStairs = env.GetObjects(searchScope, forStory, typeof(global::Torvolio.CaltaRa.Elements.BaseStair));

            // All mutator objects in the document are collected, and references are updated only
            // for floors and claddings. This must happen before DoMutation runs below.
            global::Torvolio.CyCore.Collections.BaseObjectCollList allMutators = global::Torvolio.CyCore.Mutation.CollectMutatorObjects(env.Document);
            // Floors and claddings get their mutator references refreshed against the full mutator
            // set after their geometry has been clipped.
            global::Torvolio.CyCore.Mutation.UpdateMutatorReferences(allMutators, allFloors);
            global::Torvolio.CyCore.Mutation.UpdateMutatorReferences(allMutators, allRoomCladdings);

            // This adds document objects with mutator references that the AECManager intersection
            // does not otherwise cover; it may be null.
            global::Torvolio.CyCore.Collections.BaseObjectCollList mutatorsWithoutStory = GetAecMutatorsWOStory(env.Document);

            // The lists are applied in the order added: document-wide roofs, dormers, windows and
            // chimneys first, then the scoped elements, stairs, and the extra mutator targets
            // last. Null lists are allowed and skipped.
            System.Collections.Generic.List<global::Torvolio.CyCore.Collections.BaseObjectCollList> updateLists = new System.Collections.Generic.List<global::Torvolio.CyCore.Collections.BaseObjectCollList>(12);
            updateLists.Add(roofsInDoc);
            updateLists.Add(dormersInDoc);
            updateLists.Add(roofWindowsInDoc);
            updateLists.Add(chimneyInDoc);
            updateLists.Add(allWalls);
            updateLists.Add(allCeilings);
            updateLists.Add(allFloors);
            updateLists.Add(allBearers);
            updateLists.Add(allSupports);
            updateLists.Add(allRooms);
            updateLists.Add(allRoomCladdings);
            updateLists.Add(allStairs);
            updateLists.Add(mutatorsWithoutStory);

            // One progress sequence spans all lists together.
            UpdateGlobalObjectsClipping(args, updateLists);
        }

        /// <summary>
        /// Runs the clipping update across a given wall list and scope. Roof solid variants are
        /// built for the different element kinds, ceilings, floors, roofs, walls and rooms are
        /// clipped in order, room claddings are created or removed to match roof clipping, and
        /// claddings are clipped. All roof solid lists built here are disposed at the end.
        /// </summary>
        private static void UpdateIntersection(UpdateIntersectionArgs args, global::Torvolio.CyCore.Collections.BaseObjectCollList allWalls, global::Torvolio.CaltaRa.Model.ObjectSearchScope scope, global::Torvolio.CaltaRa.Elements.AECElement startElement)
        {
            if (!clippingOn)
            {
                return;
            }

            global::Torvolio.CaltaRa.Model.BEnvironment env = args.Environment;

            // All seven lists stay null when the scope holds no roofs, and each consumer then
            // skips its roof clip.
            global::Torvolio.CySolid.Collections.SolidCollList wallRoofSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList wallInnerRoofSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList ceilingRoofSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList roomRoofSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList claddingRoofSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList claddingSolids = null;
            global::Torvolio.CySolid.Collections.SolidCollList bearerRoofSolids = null;

            // Roof presence is tested in the given scope, but the solid lists below are always
            // built with Document scope.
            global::Torvolio.CyCore.Collections.BaseObjectCollList roofsInDoc = env.GetObjects(scope, null, typeof(global::Torvolio.CaltaRa.Elements.BaseRoof), true);
            if ((roofsInDoc != null) && (roofsInDoc.Count > 0))
            {
                // wallRoofSolids and ceilingRoofSolids share the AboveConstructionLayer type and
                // differ only in the first flag.
                wallRoofSolids = PrivGetRoofSolidCollListFromActiveFoil(env, global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, global::Torvolio.CaltaRa.Elements.Roof.eRoofSolidTyp.AboveConstructionLayer, true, false, false);

                ceilingRoofSolids = PrivGetRoofSolidCollListFromActiveFoil(env, global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, global::Torvolio.CaltaRa.Elements.Roof.eRoofSolidTyp.AboveConstructionLayer, false, false, false);

                claddingRoofSolids = PrivGetRoofSolidCollListFromActiveFoil(env, global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, global::Torvolio.CaltaRa.Elements.Roof.eRoofSolidTyp.AboveRaftersCladding, true, false, false);

                // The seven lists use four roof solid types: AboveConstructionLayer,
                // AboveRaftersCladding, BelowTopSideOfIntenalCladdingLayer and
                // AboveInternalCladding, with different flag combinations.
                wallInnerRoofSolids = PrivGetRoofSolidCollListFromActiveFoil(env, global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, CaltaRa.Elements.Roof.eRoofSolidTyp.BelowTopSideOfIntenalCladdingLayer, false, true, false);

                roomRoofSolids = PrivGetRoofSolidCollListFromActiveFoil(env, global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, global::Torvolio.CaltaRa.Elements.Roof.eRoofSolidTyp.AboveInternalCladding, true, true, false);

                claddingSolids = PrivGetRoofSolidCollListFromActiveFoil(env, global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, CaltaRa.Elements.Roof.eRoofSolidTyp.AboveInternalCladding, true, true, true);

                bearerRoofSolids = PrivGetRoofSolidCollListFromActiveFoil(env, global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, CaltaRa.Elements.Roof.eRoofSolidTyp.BelowTopSideOfIntenalCladdingLayer, true, true, true);
            }

            // Chimneys, supports, ceilings and floors follow the given scope, while bearers, rooms
            // and roof windows below are always searched document-wide.
            global::Torvolio.CyCore.Collections.BaseObjectCollList chimneyInDoc = env.GetObjects(scope, null, typeof(global::Torvolio.CaltaRa.Elements.BaseChimney));
            global::Torvolio.CyCore.Collections.BaseObjectCollList supportInDoc = env.GetObjects(scope, null, typeof(global::Torvolio.CaltaRa.Elements.BaseSupport));
            global::Torvolio.CyCore.Collections.BaseObjectCollList ceilingInDoc = env.GetObjects(scope, null, typeof(global::Torvolio.CaltaRa.Elements.BaseCeiling));
            global::Torvolio.CyCore.Collections.BaseObjectCollList floorInDoc = env.GetObjects(scope, null, typeof(global::Torvolio.CaltaRa.Elements.BaseFloor));
            // Bearers are gathered document-wide whatever the given scope.
            global::Torvolio.CyCore.Collections.BaseObjectCollList bearersInDoc = env.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, null, typeof(global::Torvolio.CaltaRa.Elements.BaseBearer));

            // The list holds only the bearers. Each is cast to BaseWall, so every bearer must be a
            // BaseWall, and it is passed where wall lists are expected.
            global::Torvolio.CyCore.Collections.BaseObjectCollList bearersAndSlabsInDoc = new global::Torvolio.CyCore.Collections.BaseObjectCollList();
            foreach (global::Torvolio.CyCore.IBaseObject foilObject in bearersInDoc)
            {
                global::Torvolio.CaltaRa.Elements.BaseWall wall = (global::Torvolio.CaltaRa.Elements.BaseWall)foilObject;
                bearersAndSlabsInDoc.Add(wall);
            }

            // Rooms and roof windows are taken from the whole document, independent of scope.
            global::Torvolio.CyCore.Collections.BaseObjectCollList allRooms = env.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, null, typeof(global::Torvolio.CaltaRa.Model.BRoom));
            global::Torvolio.CyCore.Collections.BaseObjectCollList allRoofWindows = env.GetObjects(global::Torvolio.CaltaRa.Model.ObjectSearchScope.Document, null, typeof(global::Torvolio.CaltaRa.Elements.BaseRoofWindow));

            // Ceilings are clipped first because walls then clip against ceiling.Solids, and rooms
            // and claddings use ceiling.ClipSolid, so those must already be current.
            UpdateCeilingIntersection(args, allWalls, ceilingInDoc, chimneyInDoc, wallRoofSolids);
            UpdateFloorIntersection(args, floorInDoc, bearersAndSlabsInDoc, chimneyInDoc, supportInDoc, wallRoofSolids);
            PrivUpdateRoofIntersections(args, roofsInDoc, false);
            // By position, UpdateWallIntersection receives wallRoofSolids as innerRoofSolids,
            // wallInnerRoofSolids as outerRoofSolids, ceilingRoofSolids as stoneRoofSolids and
            // claddingRoofSolids as dormerSolids.
            UpdateWallIntersection(args, allWalls, ceilingInDoc, wallRoofSolids, wallInnerRoofSolids, ceilingRoofSolids, claddingRoofSolids);
            // Rooms receive only the bearers as their wall list and claddingSolids as their roof
            // list. Inner walls are found per room inside UpdateRoomIntersection.
            UpdateRoomIntersection(args, allRooms, bearersAndSlabsInDoc, ceilingInDoc, chimneyInDoc, claddingSolids);

            // The cladding list is rebuilt from the rooms after they have been clipped, since
            // IsClippedByRoof is asked of the updated rooms.
            global::Torvolio.CyCore.Collections.BaseObjectCollList allRoomCladdings = new global::Torvolio.CyCore.Collections.BaseObjectCollList();
            foreach (global::Torvolio.CyCore.IBaseObject foilObject in allRooms)
            {
                global::Torvolio.CaltaRa.Model.BRoom room = (global::Torvolio.CaltaRa.Model.BRoom)foilObject;

                // Example: a room clipped by the roof with no cladding gets one created and added;
                // a room no longer clipped that still has one loses it and is not added.
                if (room.IsClippedByRoof())
                {
                    // An existing cladding is reused, so repeated updates do not create
                    // duplicates.
                    if (room.Cladding == null)
                    {
                        room.CreateCladding();
                    }

                    allRoomCladdings.Add(room.Cladding);
                }
                else
                {
                    // Rooms that are no clipped by the roof anymore should get their cladding removed.
                    if (room.Cladding != null)
                    {
                        room.RemoveCladding();
                    }
                }
            }

            // Claddings receive roomRoofSolids as innerRoofSolids and bearerRoofSolids as
            // innerRoofBottom.
            UpdateInternalCladdingIntersection(args, allRoomCladdings, ceilingInDoc, allRoofWindows, allRooms, chimneyInDoc, roomRoofSolids, bearerRoofSolids);

            // Each roof solid list built above is disposed once every consumer has run. None of
            // them is used after this point.
            if (wallRoofSolids != null)
            {
                wallRoofSolids.ClearAndDispose();
            }

            if (wallInnerRoofSolids != null)
            {
                wallInnerRoofSolids.ClearAndDispose();
            }

            if (ceilingRoofSolids != null)
            {
                ceilingRoofSolids.ClearAndDispose();
            }

            if (roomRoofSolids != null)
            {
                roomRoofSolids.ClearAndDispose();
            }

            if (claddingRoofSolids != null)
            {
                claddingRoofSolids.ClearAndDispose();
            }

            if (claddingSolids != null)
            {
                claddingSolids.ClearAndDispose();
            }

            if (bearerRoofSolids != null)
            {
                bearerRoofSolids.ClearAndDispose();
            }
        }

        /// <summary>
        /// Get all mutator targets in the document that have mutator references and are not handled by the AECManager intersection
        /// </summary>
        private static global::Torvolio.CyCore.Collections.BaseObjectCollList GetAecMutatorsWOStory(global::Torvolio.CyCore.Document doc)
        {
            // A null document gives null, which UpdateGlobalObjectsClipping treats as an empty
            // list.
            if (doc == null)
            {
                return null;
            }

            global::Torvolio.CyCore.Collections.BaseObjectCollList mutators = null;

            // The search covers two levels only: each foil in the document group, then each object
            // directly in that foil.
            foreach (global::Torvolio.CyCore.IBaseObject foilObject in doc.DocumentGroup.BaseObjectList)
            {
                global::Torvolio.CyCore.BFoil foil = (global::Torvolio.CyCore.BFoil)foilObject;
                if (foil == null)
                {
                    continue;
                }

                foreach (global::Torvolio.CyCore.IBaseObject foilObject2 in ((global::Torvolio.CyCore.BGroup)foil).BaseObjectList)
                {
                    global::Torvolio.CyCore.BaseObject baseObj = (global::Torvolio.CyCore.BaseObject)foilObject2;
                    // Terrain objects are skipped even when they are mutator targets.
                    if (baseObj is Torvolio.CaltaRa.Elements.Terrain.BaseTerrain)
                    {
                        continue;
                    }

                    global::Torvolio.CyCore.IMutatorTarget mutatorTarget = baseObj as global::Torvolio.CyCore.IMutatorTarget;
                    if (mutatorTarget == null)
                    {
                        continue;
                    }

                    // Targets with no mutator references have nothing to apply and are skipped.
                    if ((mutatorTarget.MutatorReferences == null) || (mutatorTarget.MutatorReferences.Count == 0))
                    {
                        continue;
                    }

                    global::Torvolio.CaltaRa.Elements.AECElement aecElement = mutatorTarget as global::Torvolio.CaltaRa.Elements.AECElement;
                    // Only AEC elements that report being handled by the intersection update are
                    // skipped. Non-AEC mutator targets are always included.
                    if ((aecElement != null) && (aecElement.IsHandledByAECManagerIntersection()))
                    {
                        continue;
                    }

                    // The list is created lazily, so the method returns null, not an empty list,
                    // when nothing qualifies.
                    if (mutators == null)
                    {
                        mutators = new global::Torvolio.CyCore.Collections.BaseObjectCollList();
                    }

                    mutators.Add(mutatorTarget);
                }
            }

            // Null when the document has no qualifying targets.
            return mutators;
        }

        /// <summary>
        /// Update all elements in the list with their MutatorTarget.DoMutation method
        /// </summary>
        private static void UpdateGlobalObjectsClipping(UpdateIntersectionArgs args, System.Collections.Generic.List<global::Torvolio.CyCore.Collections.BaseObjectCollList> allGlobalObjectLists)
        {
            // The total is the sum of all non-null list sizes. Example: lists of 3, null and 5
            // give 8 progress steps.
            int nMaxLength = 0;
            foreach (global::Torvolio.CyCore.Collections.BaseObjectCollList allElements in allGlobalObjectLists)
            {
                if (allElements != null)
                {
                    nMaxLength += allElements.Count;
                }
            }

            // When every list is null or empty, no progress sequence is started.
            if (nMaxLength == 0)
            {
                return;
            }

            // One sequence covers every list, so progress runs from the first element of the first
            // list to the last element of the last.
            args.ProgressNewSequence(ProgressTextType.Element, Torvolio.CaltaRa.Resources.Strings.strUpdateProgressGlobalClipping, nMaxLength);

            foreach (global::Torvolio.CyCore.Collections.BaseObjectCollList allElements in allGlobalObjectLists)
            {
                // Do update for passed elements
                if (allElements != null)
                {
                    // Lists are processed in the order given. No de-duplication is done, so an
                    // object present in two lists gets DoMutation once per list.
                    foreach (global::Torvolio.CyCore.IBaseObject foilObject in allElements)
                    {
                        // Progress advances for every entry, including those that are not mutator
                        // targets, so the count matches the total computed above.
                        args.ProgressNextElement();
                        global::Torvolio.CyCore.IMutatorTarget elemToClip = foilObject as global::Torvolio.CyCore.IMutatorTarget;
                        if (elemToClip != null)
                        {
                            // Entries that are not IMutatorTarget are skipped without error.
                            elemToClip.DoMutation();
                        }
                    }
                }
            }
        }
    }
}
