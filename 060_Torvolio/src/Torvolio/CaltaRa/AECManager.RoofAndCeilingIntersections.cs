/*
 * Recomputes the geometric clipping between roofs, ceilings, foundations, walls, supports,
 * chimneys and related building elements after one of them changes. The single-element entry
 * methods stop early when `clippingOn` is false. Otherwise they collect the affected elements from
 * the `BEnvironment`, using height comparisons and bounding-box overlap tests, and hand those
 * lists to list-based clipping passes in a fixed order. Each pass takes an element out of the
 * document's view manager, rebuilds or clips its solids, logs any exception and puts the element
 * back in a `finally` block. Temporary solid lists built from roof, chimney and opening solids are
 * disposed when a pass ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Foundation;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI;
using Torvolio.CyRoof;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyCatalog;
using Torvolio.CaltaRa.Controls;
using System.Runtime.Remoting.Messaging;


namespace Torvolio.CaltaRa
{
    public sealed partial class AECManager
    {
        #region Update object relations

        #region Private static methods

        /// <summary>
        /// Clips each foundation in `bearers` against the foundations in `openings`, running the
        /// loop only when `openings` holds at least one entry. A slab in `openings` cuts the
        /// current bearer. A strip foundation in `openings` is instead cut by the bearer and is
        /// refreshed in the active document's view.
        /// </summary>
        private static void PrivUpdateRoofRigidObjectIntersections(UpdateIntersectionArgs args, BaseObjectCollList bearers, BaseObjectCollList openings, bool construct)
        {
            if (bearers == null || bearers.Count == 0)
                return;

            // Starts a progress sequence sized to the bearer count; each bearer below advances it
            // by one step.
            args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strBearers, bearers.Count);

            SolidCollList oplist = null;
            if (openings != null && openings.Count > 0)
                oplist = new SolidCollList(openings.Count);

            if (oplist != null)
            {
                foreach (BaseObject o in bearers)
                {
                    AECElement bearer = (AECElement)o;
                    args.ProgressNextElement();
                    args.Document.ViewManRemove(bearer, false);

                    try
                    {
                        // With `construct` set, the bearer's solids are rebuilt first, so clipping
                        // starts from uncut geometry instead of adding to earlier cuts.
                        if (construct)
                            bearer.ConstructSolidGeometry();

                        foreach (BaseObject o2 in openings)
                        {
                            AECElement op = (AECElement)o2;
                            BaseFoundation f = op as BaseFoundation;
                            // The GUID comparison stops a slab from clipping itself when the same
                            // foundation appears in both lists, which happens when the caller
                            // builds both lists from one story.
                            if (f != null && bearer.ObjectGuid != f.ObjectGuid && f.FoundationProps.FoundationType == FoundationType.Slab)
                            {
                                bearer.ClipAgainstSolids(op.Solids);
                            }
                            else
                            {
                                BaseStripFoundation sf = op as BaseStripFoundation;
                                if (sf != null)
                                {
                                    // The direction is reversed here: the strip foundation loses
                                    // the bearer's volume, and the strip is removed and reinserted
                                    // so the view shows its new solids.
                                    sf.ClipAgainstSolids(bearer.Solids);
                                    Torvolio.CyCore.Application.ActiveDocument.ViewManRemove(sf, false);
                                    Torvolio.CyCore.Application.ActiveDocument.ViewManInsert(sf, false);
                                }
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        // An exception stops only the current bearer; the loop goes on with the
                        // next one, and `finally` still restores the bearer to the view.
                        Logging.Log(null, e);
                    }
                    finally
                    {
                        args.Document.ViewManInsert(bearer, false);
                    }
                }

                oplist.ClearAndDispose();
            }
        }
        /// <summary>
        /// Rebuilds one foundation, reclips every foundation on its story against the others, then
        /// applies point-foundation clipping. The view removal and reinsertion bracket all three
        /// steps.
        /// </summary>
        private static void PrivUpdateFoilIntersections(UpdateIntersectionArgs args, BaseFoundation o)
        {
            if (o == null)
                return;

            if (!clippingOn)
                return;

            args.Document.ViewManRemove(o, false);
            o.Rebuild(false);
            PrivUpdateFoilIntersections(args, o, o.Foil, false);
            ClipPointFoundation(args, o);
            args.Document.ViewManInsert(o, false);
        }
        /// <summary>
        /// A railing is only rebuilt; no other element is clipped against it here.
        /// </summary>
        private static void PrivUpdateRailingIntersections(UpdateIntersectionArgs args, BaseRailing o)
        {
            if (o == null)
                return;

            if (!clippingOn)
                return;

            args.Document.ViewManRemove(o, false);
            o.ConstructSolidGeometry();
            args.Document.ViewManInsert(o, false);
        }
        /// <summary>
        /// Queries the story's foundations twice. The copy with `o` removed serves as the cutters
        /// and the full copy serves as the bearers, so `o` is clipped by the others and also cuts
        /// them. With `exbuildings` set, the terrain object is rebuilt afterwards. Nothing happens
        /// when the foil has no story.
        /// </summary>
        private static void PrivUpdateFoilIntersections(UpdateIntersectionArgs args, BaseFoundation o, BFoil foil, bool exbuildings)
        {
            if (o == null)
                return;

            if (!clippingOn)
                return;

            if (foil == null)
                return;

            BStory story = GetStoryFromFoil(o.Document, foil);
            if (story == null)
                return;

            BEnvironment env = args.Environment;
            BaseObjectCollList bcl = env.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFoundation));
            bcl.Remove(o);
            BaseObjectCollList carriers = env.GetObjects(ObjectSearchScope.GivenObject, story, typeof(BaseFoundation));

            PrivUpdateRoofRigidObjectIntersections(args, carriers, bcl, true);

            if (exbuildings)
            {
                if (env.Terrain != null && env.Terrain.TerrainObject != null)
                    env.Terrain.TerrainObject.Rebuild(false);
            }
        }

        /// <summary>
        /// Returns the roof solid of the given type, lifted or extended by a z offset when
        /// `padding` is set. For `BelowTopSideOfIntenalCladdingLayer` the offset starts at the
        /// story's cladding preset. For example, a preset of 2 and a rafter height of 20 give 22
        /// when `extrude` is set, and 2 when it is not. For `AboveInternalCladding` only the rafter
        /// height can add. Any other type, or `padding` false, gives 0.
        /// </summary>
        private static Solid PrivGetRoofSolidFromActiveFoil(BEnvironment env, BaseRoof roof, Elements.Roof.eRoofSolidTyp solidtyp, bool insectconstrlayer, bool padding, bool extrude)
        {
            double tabzoffset = 0;

            if (padding)
            {
                if (solidtyp == Elements.Roof.eRoofSolidTyp.AboveInternalCladding)
                {
                    if (extrude)
                        tabzoffset += roof.RoofProps.DefaultCrease.Rafter.Height;
                }
                else if (solidtyp == Elements.Roof.eRoofSolidTyp.BelowTopSideOfIntenalCladdingLayer)
                {
                    BStory story = roof.ParentStory;

                    // Falls back to the story found through the roof's foil when the roof has no
                    // parent story. If neither exists, the offset stays 0.
                    if (story == null)
                    {
                        story = GetStoryFromFoil(env.Document, roof.Foil);
                    }

                    if (story != null)
                        tabzoffset = story.Props.CladdingThicknessPreset;

                    if (extrude)
                        tabzoffset += roof.RoofProps.DefaultCrease.Rafter.Height;
                }
            }

            // A roof with no sections has no surfaces to build a solid from, so its surfaces are
            // rebuilt before the solid is requested.
            if (roof.Roof.Sections.Count < 1)
            {
                roof.RebuildSurfaces();
            }

            return roof.GetRoofSolid(solidtyp, tabzoffset, insectconstrlayer);
        }
        /// <summary>
        /// Collects the solids of every roof in scope. Null and non-computable solids are left out
        /// of the result.
        /// </summary>
        private static SolidCollList PrivGetRoofSolidCollListFromActiveFoil(BEnvironment env, ObjectSearchScope scope, Elements.Roof.eRoofSolidTyp solidtyp, bool insectconstrlayer, bool padding, bool extrude)
        {
            SolidCollList bcl = new SolidCollList();
            foreach (BaseObject o in env.GetObjects(scope, null, typeof(BaseRoof), true))
            {
                BaseRoof f = (BaseRoof)o;
                Solid roof = PrivGetRoofSolidFromActiveFoil(env, f, solidtyp, insectconstrlayer, padding, extrude);
                if (roof != null && roof.IsComputable)
                    bcl.Add(roof);
            }
            return bcl;
        }
        /// <summary>
        /// Appends to `planesList` each roof whose construction-layer solid overlaps the caller's
        /// geometry. A roof is tested only when the caller's top height reaches at least the roof's
        /// lowest point. `Bearer` and `Chimney` callers add nothing, and neither does any type
        /// without a case here.
        /// </summary>
        private static void PrivUpdateRoofObjectIntersections(BEnvironment env, ObjectSearchScope scope, BaseObject select, ClipObjectType clipobjecttype, BaseObject caller, BaseObjectCollList planesList)
        {
            if (caller == null || planesList == null) return;

            BaseObjectCollList roofs = env.GetObjects(scope, select, typeof(BaseRoof), true);
            if (roofs.Count == 0)
                return;

            #region determine bearer plane height to be clipped to

            BFoil foil;
            switch (clipobjecttype)
            {
                case ClipObjectType.Support:
                    BaseSupport support = caller as BaseSupport;
                    if (support == null)
                        return;

                    // The foil is looked up in this order: the element's own `Foil`, then the foil
                    // found by the stored GUID, then the application's active foil.
                    foil = support.Foil;
                    if (foil == null)
                        foil = env.Document.FindBaseObjectByGuid(support.FoilGuid) as BFoil;

                    if (foil == null)
                        foil = Torvolio.CyCore.Application.ActiveFoil;

                    // Absolute top of the support. For example, a working plane at z 300 plus a
                    // support height of 250 gives 550. A roof at level 500 whose cladding bottom
                    // has a minimum z of 20 starts at 520, so 550 >= 520 and the roof goes on to
                    // the overlap test.
                    var suppheight = foil.WorkingPlane.PlanePoint.z + support.Height;

                    foreach (BaseRoof roof in roofs)
                    {
                        if (suppheight >= (roof.GetLevelZ() + roof.RoofCladdingBottom.Min.z))
                        {
                            Solid rcbot = PrivGetRoofSolidFromActiveFoil(env, roof, Elements.Roof.eRoofSolidTyp.AboveConstructionLayer, true, false, false);

                            if (rcbot != null)
                            {
                                IBounds sb = support.HullSolid.GetBounds();
                                IBounds fb = rcbot.GetBounds();

                                // The overlap test uses bounding boxes only, so a roof counts as
                                // soon as the boxes touch, even if the solids themselves do not.
                                if (sb.IntersectsBounds(fb))
                                    AddUnique(planesList, roof);

                                // The roof solid is a temporary copy made only for the test and is
                                // disposed right away.
                                rcbot.Dispose();
                            }
                        }
                    }
                    break;

                case ClipObjectType.Ceiling:
                    BaseCeiling ceiling = caller as BaseCeiling;
                    if (ceiling == null)
                        return;

                    foil = ceiling.Foil;
                    if (foil == null)
                        foil = env.Document.FindBaseObjectByGuid(ceiling.FoilGuid) as BFoil;

                    if (foil == null)
                        foil = Torvolio.CyCore.Application.ActiveFoil;

                    // The ceiling's top is the plane z plus the ceiling level plus its thickness,
                    // compared against the roof's own minimum z instead of its cladding bottom.
                    var ceiheight = foil.WorkingPlane.PlanePoint.z + ceiling.Level + ceiling.Thickness;

                    foreach (BaseRoof roof in roofs)
                    {
                        if (ceiheight >= (roof.GetLevelZ() + roof.Roof.Min.z))
                        {
                            Solid rcbot = PrivGetRoofSolidFromActiveFoil(env, roof, Elements.Roof.eRoofSolidTyp.AboveConstructionLayer, true, false, false);

                            if (rcbot != null)
                            {
                                // A ceiling has several solids; the first solid whose box overlaps
                                // is enough, and `break` keeps `AddUnique` from being called again
                                // for the same roof.
                                foreach (Solid cs in ceiling.Solids)
                                {
                                    IBounds cb = cs.GetBounds();
                                    IBounds fb = rcbot.GetBounds();

                                    if (cb.IntersectsBounds(fb))
                                    {
                                        AddUnique(planesList, roof);
                                        break;
                                    }
                                }

                                rcbot.Dispose();
                            }
                        }
                    }
                    break;

                case ClipObjectType.Wall:
                    BaseWall wall = caller as BaseWall;
                    if (wall == null)
                        return;

                    // For walls, `UpperLevel` is compared directly, without adding a foil plane
                    // height.
                    var levz = wall.UpperLevel;

                    foreach (BaseRoof roof in roofs)
                    {
                        if (levz >= (roof.GetLevelZ() + roof.Roof.Min.z))
                        {
                            Solid rcbot = PrivGetRoofSolidFromActiveFoil(env, roof, Elements.Roof.eRoofSolidTyp.AboveConstructionLayer, true, false, false);

                            if (rcbot != null)
                            {
                                IBounds sb = wall.HullSolid.GetBounds();
                                IBounds fb = rcbot.GetBounds();

                                if (sb.IntersectsBounds(fb))
                                    AddUnique(planesList, roof);

                                rcbot.Dispose();
                            }
                        }
                    }
                    break;

                case ClipObjectType.Bearer:
                case ClipObjectType.Chimney:
                    return;
            }
            #endregion
        }
        /// <summary>
        /// Clips each ceiling against one combined list of cutters: the roofs' construction-layer
        /// solids, the computable chimney clipping solids, and clones of the opening solids. After
        /// clipping, each opening is registered with the ceiling unless it is already a child or an
        /// opening of it.
        /// </summary>
        private static void PrivUpdateCeilingIntersections(UpdateIntersectionArgs args, BaseObjectCollList ceilings, BaseObjectCollList openings, BaseObjectCollList roofs, BaseObjectCollList chimneys, bool construct)
        {
            if (ceilings == null || ceilings.Count == 0)
                return;

            args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strCeilings, ceilings.Count);

            SolidCollList oplist = new SolidCollList();

            if (roofs != null)
            {
                foreach (BaseRoof roof in roofs)
                {
                    oplist.Add(PrivGetRoofSolidFromActiveFoil(args.Environment, roof, Elements.Roof.eRoofSolidTyp.AboveConstructionLayer, true, false, false));
                }
            }

            if (chimneys != null)
            {
                foreach (BaseChimney chimney in chimneys)
                {
                    Solid sol = chimney.ClippingSolid;
                    // A chimney solid that cannot be computed is disposed and never used as a
                    // cutter.
                    if (!sol.IsComputable)
                        sol.Dispose();
                    else
                        oplist.Add(sol);
                }
            }

            if (openings != null)
            {
                foreach (BaseOpening opening in openings)
                {

                    // Clones go into the list because the whole list is disposed at the end of
                    // this method.
                    oplist.Add((Solid)opening.OpeningSolid.Clone());
                }
            }

            foreach (BaseObject o in ceilings)
            {
                BaseCeiling ceiling = (BaseCeiling)o;
                // A ceiling without solids is skipped before the progress step, so it does not
                // advance the progress counter.
                if (ceiling.Solids == null || ceiling.Solids.Count == 0)
                    continue;

                args.ProgressNextElement();
                args.Document.ViewManRemove(ceiling, false);

                try
                {
                    if (construct)
                        ceiling.ConstructSolidGeometry();

                    ceiling.ClipAgainstSolids(oplist);
                    if (openings != null)
                    {
                        foreach (BaseOpening opening in openings)
                        {
                            if (!ceiling.Children.Contains(opening) && !ceiling.Openings.Contains(opening))
                                ceiling.AddOpening(opening);
                        }
                    }
                }
                catch (Exception e)
                {
                    Logging.Log(null, e);
                }
                finally
                {
                    args.Document.ViewManInsert(ceiling, false);
                }
            }

            // The cutters are disposed once, after all ceilings share them.
            oplist.ClearAndDispose();
        }
        /// <summary>
        /// Full rebuild around a set of roofs. First it gathers every dependent element in the
        /// document: walls, ceilings, floors, upstand beams, underbeams, supports and room
        /// wallsets. `overroof` is still in `bearers` while this happens. Then it reclips them in
        /// order: roofs against chimneys, underbeams, ceilings, floors, walls, rooms, and finally
        /// internal claddings.
        /// </summary>
        private static void PrivUpdateRoofIntersections(UpdateIntersectionArgs args, BaseObjectCollList bearers, BaseRoof overroof)
        {
            if (bearers == null) return;

            BEnvironment env = args.Environment;
            BaseObjectCollList chimneys = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseChimney));

            #region Clipping propertie collection
            BaseObjectCollList walls = new BaseObjectCollList { };
            CollectWallsToClip(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, bearers, walls);

            BaseObjectCollList ceilings = PrivGetCeilingsCollList(env, ObjectSearchScope.Document, null, true);

            BaseObjectCollList floors = GetAndUpdateClipFloors(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, bearers);

            BaseObjectCollList upstanding_beams = GetBearersOfType(env, ObjectSearchScope.Document, null, WallType.UpstandBeam);
            BaseObjectCollList underbeams = GetBearersOfType(env, ObjectSearchScope.Document, null, WallType.UnderBeam);

            BaseObjectCollList beams = new BaseObjectCollList { };
            GetAndUpdateClipSupports(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, bearers, beams);

            BaseObjectCollList wallsets = new BaseObjectCollList { };
            ClipRoom(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, bearers, wallsets);

            #endregion

            BaseObjectCollList windows = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoofWindow));

            // `overroof` helps pick the dependent elements above but is taken out before the
            // clipping passes, so it does not act as a cutter in them.
            if (overroof != null)
                bearers.Remove(overroof);

            PrivUpdateRoofIntersections(args, bearers, false);
            ClipBearersAgainstRoofs(args, underbeams, bearers, true);
            PrivUpdateCeilingIntersections(args, ceilings, null, bearers, chimneys, true);
            UpdateCeilingIntersection(args, floors, upstanding_beams, chimneys, beams, bearers, true, true);
            ClipWalls(args, walls, ceilings, bearers, true);
            ClipRoom(args, wallsets, ceilings, bearers, beams, chimneys, true);

            // Internal claddings are derived from the wallsets after the room pass has already run
            // on them.
            BaseObjectCollList integrated_wallsets = GetInternalCladdings(env, wallsets);
            ClipInternalCladding(args, integrated_wallsets, ceilings, windows, chimneys, beams, bearers, true);
        }

        /// <summary>
        /// Updates each roof by subtracting its assigned chimneys' clipping solids from the solids
        /// `GetAssignedChimneys` returns. The subtraction runs only when the call succeeds and both
        /// lists are non-empty. With `extrude` set, the roof is rebuilt first.
        /// </summary>
        private static void PrivUpdateRoofIntersections(UpdateIntersectionArgs args, BaseObjectCollList roofs, bool extrude)
        {
            if (roofs == null || roofs.Count == 0)
                return;

            args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strRoofPlural, roofs.Count);

            foreach (BaseObject o in roofs)
            {
                BaseRoof roof = (BaseRoof)o;
                args.ProgressNextElement();
                args.Document.ViewManRemove(roof, false);
                try
                {
                    if (extrude)
                        roof.Rebuild();

                    List<BaseChimney> chlist;
                    List<Solid> hslist;
                    if (roof.GetAssignedChimneys(true, out chlist, out hslist))
                    {
                        if (chlist != null && chlist.Count > 0)
                        {
                            if (hslist != null && hslist.Count > 0)
                            {
                                // A fresh cutter list is built for each roof and disposed after
                                // the subtraction, so chimney solids never carry over from one
                                // roof to the next.
                                SolidCollList oplist = new SolidCollList(chlist.Count);
                                foreach (BaseChimney chimney in chlist)
                                {
                                    Solid sol = chimney.ClippingSolid;
                                    if (!sol.IsComputable)
                                        sol.Dispose();
                                    else
                                        oplist.Add(sol);
                                }

                                foreach (Solid s in hslist)
                                {
                                    s.SubtractSolids(oplist);
                                }

                                oplist.ClearAndDispose();
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    Logging.Log(null, e);
                }
                finally
                {
                    args.Document.ViewManInsert(roof, false);
                }
            }
        }
        /// <summary>
        /// Reclips everything that depends on any roof in the document when a roof element changes.
        /// Roofs, rooms and internal claddings are processed first. Ceilings, supports, floors,
        /// walls and underbeams follow without rebuilding their geometry.
        /// </summary>
        private static void PrivUpdateRoofElementIntersections(UpdateIntersectionArgs args, Elements.Roof.AECRoofElement o)
        {
            if (o == null)
                return;

            BEnvironment env = args.Environment;

            if (!clippingOn)
                return;

            BaseObjectCollList roofs = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
            BaseObjectCollList walls = new BaseObjectCollList { };
            CollectWallsToClip(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, roofs, walls);

            BaseObjectCollList ceilings = new BaseObjectCollList { };
            // Ceilings are picked by height against each roof. A ceiling is added once for every
            // roof it passes, so this list can contain repeats.
            PrivUpdateCeilingObjectIntersections(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, roofs, ceilings);

            BaseObjectCollList floors = GetAndUpdateClipFloors(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, roofs);

            BaseObjectCollList beams = new BaseObjectCollList { };
            GetAndUpdateClipSupports(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, roofs, beams);

            BaseObjectCollList underbeams = GetBearersOfType(env, ObjectSearchScope.Document, null, WallType.UnderBeam);
            BaseObjectCollList wallsets = new BaseObjectCollList { };
            ClipRoom(env, ObjectSearchScope.Document, null, ClipObjectType.Roof, roofs, wallsets);

            BaseObjectCollList windows = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoofWindow));
            BaseObjectCollList chimnees = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseChimney));
            PrivUpdateRoofIntersections(args, roofs, false);
            ClipRoom(args, wallsets, ceilings, roofs, beams, chimnees, true);
            BaseObjectCollList integrated_wallsets = GetInternalCladdings(env, wallsets);
            ClipInternalCladding(args, integrated_wallsets, ceilings, windows, chimnees, beams, roofs, true);

            PrivUpdateCeilingIntersections(args, ceilings, null, roofs, null, false);
            UpdateSupportIntersection(args, beams, roofs, null, false);
            UpdateCeilingIntersection(args, floors, null, null, null, roofs, false, true);
            ClipWalls(args, walls, null, roofs, false);
            ClipBearersAgainstRoofs(args, underbeams, roofs, false);
        }
        /// <summary>
        /// Appends `roof` to the document's roofs and passes it as `overroof`. It therefore takes
        /// part in collecting dependent elements, and the overload then calls `Remove` on it before
        /// clipping.
        /// </summary>
        private static void PrivUpdateRoofRootedIntersections(UpdateIntersectionArgs args, BaseRoof roof)
        {
            if (roof == null)
                return;

            if (!clippingOn)
                return;

            BaseObjectCollList roofs = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
            roofs.Add(roof);
            PrivUpdateRoofIntersections(args, roofs, roof);
        }
        /// <summary>
        /// Like the rooted variant, but with no roof excluded: every document roof takes part in
        /// the collection and the clipping.
        /// </summary>
        private static void PrivUpdateRoofIntersections(UpdateIntersectionArgs args, BaseRoof roof)
        {
            if (roof == null)
                return;

            if (!clippingOn)
                return;

            BaseObjectCollList roofs = args.Environment.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoof), true);
            PrivUpdateRoofIntersections(args, roofs, null);
        }
        /// <summary>
        /// Only walls among the dormer's children are rejoined; other child elements are ignored.
        /// </summary>
        private static void PrivUpdateDormerIntersections(UpdateIntersectionArgs args, BaseDormer dormer)
        {
            if (dormer == null)
                return;

            if (!clippingOn)
                return;

            foreach (IAECElement e in dormer.Children)
            {
                BaseWall w = e as BaseWall;
                if (w == null)
                    continue;

                RejoinWall(args, w, false, false);
            }
        }

        /// <summary>
        /// Returns every ceiling in scope when `sel_include_automatic` is true. Otherwise it
        /// removes the ceilings flagged `Automatic`, collecting them first and removing them in a
        /// second loop because the list is not changed while it is being enumerated.
        /// </summary>
        private static BaseObjectCollList PrivGetCeilingsCollList(BEnvironment env, ObjectSearchScope scope, BaseObject select, bool sel_include_automatic)
        {
            BaseObjectCollList setcl = env.GetObjects(scope, select, typeof(BaseCeiling));
            if (sel_include_automatic)
                return setcl;

            BaseObjectCollList r = new BaseObjectCollList { };
            foreach (BaseObject o in setcl)
            {
                BaseCeiling c = (BaseCeiling)o;
                if (c.Automatic)
                    r.Add(c);
            }

            foreach (BaseObject o in r)
            {
                BaseCeiling c = (BaseCeiling)o;
                setcl.Remove(c);
            }

            return setcl;
        }
        /// <summary>
        /// Adds each ceiling whose top, meaning plane z plus level plus thickness, is at or above
        /// some roof's cladding bottom. Only `ClipObjectType.Roof` is handled; any other type adds
        /// nothing.
        /// </summary>
        private static void PrivUpdateCeilingObjectIntersections(BEnvironment env, ObjectSearchScope scope, BaseObject select, ClipObjectType clipobjecttype, BaseObjectCollList roofs, BaseObjectCollList ceilings)
        {
            if (roofs == null) return;

            BaseObjectCollList setcl = env.GetObjects(scope, select, typeof(BaseCeiling));
            if (setcl.Count == 0)
                return;

            if (clipobjecttype == ClipObjectType.Roof)
            {
                foreach (BaseObject o in setcl)
                {
                    BaseCeiling cei = (BaseCeiling)o;
                    double cz = ((BaseObject)cei).Foil.WorkingPlane.PlanePoint.z + cei.Level + cei.Thickness;
                    foreach (BaseObject r in roofs)
                    {
                        BaseRoof c = (BaseRoof)r;
                        if (c.RoofCladdingBottom != null)
                        {
                            double ceiataafwerz = cz;
                            // The `?.` yields a nullable value. A null result would make the `>=`
                            // comparison false, so the ceiling would not be added.
                            double? clev2 = c.GetLevelZ() + c.RoofCladdingBottom?.Min.z;
                            if (ceiataafwerz >= clev2)
                                ceilings.Add(cei);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Reclips everything around one ceiling: its openings, the overlapping roofs, its
        /// chimneys, and the walls, supports and rooms on its story. The ceiling itself is clipped
        /// without rebuilding. Rooms and internal claddings are clipped with `construct` set.
        /// </summary>
        private static void PrivUpdateCeilingIntersections(UpdateIntersectionArgs args, BaseCeiling ceiling)
        {
            if (ceiling == null)
                return;

            if (!clippingOn)
                return;

            BEnvironment env = args.Environment;
            BStory story = GetStoryFromFoil(ceiling.Document, ceiling.Foil);

            // Wraps the single ceiling in a list because the collection and clipping methods take
            // lists.
            BaseObjectCollList s = new BaseObjectCollList { };
            s.Add(ceiling);

            BaseObjectCollList openings = new BaseObjectCollList { };
            GetAndUpdateClipObjects(env, ObjectSearchScope.Document, null, ClipObjectType.Ceiling, ceiling, openings);

            BaseObjectCollList roofs = new BaseObjectCollList { };
            PrivUpdateRoofObjectIntersections(env, ObjectSearchScope.Document, null, ClipObjectType.Ceiling, ceiling, roofs);

            BaseObjectCollList chimneys = new BaseObjectCollList { };
            ClipChimney(env, ObjectSearchScope.Document, null, ClipObjectType.Ceiling, ceiling, chimneys);

            BaseObjectCollList walls = new BaseObjectCollList { };
            CollectWallsToClip(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, s, walls);

            BaseObjectCollList beams = new BaseObjectCollList { };
            GetAndUpdateClipSupports(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, s, beams);

            BaseObjectCollList wallsets = new BaseObjectCollList { };
            ClipRoom(env, ObjectSearchScope.GivenObject, story, ClipObjectType.Ceiling, s, wallsets);

            BaseObjectCollList windows = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseRoofWindow));

            PrivUpdateCeilingIntersections(args, s, openings, roofs, chimneys, false);
            ClipWalls(args, walls, s, null, false);
            UpdateSupportIntersection(args, beams, null, s, false);
            ClipRoom(args, wallsets, s, roofs, beams, chimneys, true);

            BaseObjectCollList integrated_wallsets = GetInternalCladdings(env, wallsets);
            ClipInternalCladding(args, integrated_wallsets, s, windows, chimneys, beams, roofs, true);
        }
        /// <summary>
        /// Clips the current story's walls against every ceiling in the document and against the
        /// roofs that overlap this ceiling. Ceilings flagged `Automatic` are ignored.
        /// </summary>
        private static void PrivUpdateCeilingWallIntersections(UpdateIntersectionArgs args, BaseCeiling ceiling)
        {
            if (ceiling == null || ceiling.Automatic)
                return;

            if (!clippingOn)
                return;

            BEnvironment env = args.Environment;
            BStory story = env.CurrentBuilding.CurrentStory;

            BFoil foil = ceiling.Foil;
            if (foil == null)
                foil = env.Document.FindBaseObjectByGuid(ceiling.FoilGuid) as BFoil;

            if (foil != null)
                story = GetStoryFromFoil(ceiling.Document, foil);

            BaseObjectCollList s = new BaseObjectCollList { };
            s.Add(ceiling);
            BaseObjectCollList allwalls = env.GetObjects(ObjectSearchScope.CurrentStory, null, typeof(BaseWall));

            BaseObjectCollList roofs = new BaseObjectCollList { };
            PrivUpdateRoofObjectIntersections(env, ObjectSearchScope.Document, null, ClipObjectType.Ceiling, ceiling, roofs);

            // `s` is replaced by all ceilings in the document, so the walls are cut by every
            // ceiling and not only by the one passed in.
            s.Clear();
            s = env.GetObjects(ObjectSearchScope.Document, null, typeof(BaseCeiling));
            ClipWalls(args, allwalls, s, roofs, true);
        }
        #endregion
        #endregion
    }
}
