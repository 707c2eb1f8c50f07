/*
 * Registers the AEC element types with the application's object categories and static-type
 * registry. It also provides static helpers that find the environment, stories and story heights
 * for a document and foil, and that route element create, delete and update events into
 * intersection updates. Every lookup starts at GetEnvironment, which scans the document group for
 * the internal AEC foil; story lookups then walk buildings, stories and their foil lists. Most
 * update entry points build an UpdateIntersectionArgs, return early when it is not valid, and wrap
 * their work in BeginIntersectionUpdate and EndIntersectionUpdate inside try/finally, so the end
 * call runs even when the work throws. UpdateIntersection picks InsertElement, RemoveElement or
 * ChangeElement by event reason, and the first two then dispatch again by element type.
 */
using System;
using System.Linq;
using System.Text;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Resources;
using static Torvolio.CyMath.Util;

namespace Torvolio.CaltaRa {
    #region AEC Initializing Manager Class

    /// <summary>
    /// Management class for AEC application
    /// </summary>
    public sealed partial class AECManager {

        #region Initialize

        // registrate base object types        
        private static void RegisterBaseObjectTypes() {

            // Category names are read once from the resources and reused for both
            // RegisterBaseObjectType and RegisterStaticType below, so both registrations refer to
            // categories with identical names.
            string strCatConstruction = Strings.strCategoryConstruction;
            string strCatFinishings = Strings.strCategoryFinishings;
            string strCatRoof = Strings.strCategoryRoofConstruction;
            string strCatTerrain = Strings.strCategoryTerrain;
            string strCatLabel = Strings.strLabels;


            // Construction types are registered by category name. In this group the last flag is
            // false only for BaseCeiling.
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseWall), Strings.strWallPlural, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseCeiling), Strings.strCeilings, false);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseFloor), Strings.strFloorPlural, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseSupport), Strings.strSupports, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseFoundation), Strings.strFoundationPlural, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseStripFoundation), Strings.strStripFoundationPlural, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseChimney), Strings.strChimneys, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseHole), Strings.strHolePlural, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseCutOut), Strings.strCutOutPlural, true);
            Application.RegisterBaseObjectType(strCatConstruction, typeof(BaseBearer), Strings.strBearers, true);

            // categories could have been removed with the last load of static types
            BaseObjectCategory objectCategory = Application.Categories.FindCategoryByName(strCatFinishings, false);
            // FindCategoryByName is called with false here and may return null. In that case a
            // BaseObjectCategory is constructed with a null first argument, and the following
            // registrations use that object instead of a name string.
            if (objectCategory == null) {
                objectCategory = new BaseObjectCategory(null, strCatFinishings, true, true, true);
            }                       

            Application.RegisterBaseObjectType(objectCategory, typeof(BaseWindow), Strings.strWindowPlural, true);
            Application.RegisterBaseObjectType(objectCategory, typeof(BaseWindowConstruction), Strings.strWindowConstructionPlural, true);
            Application.RegisterBaseObjectType(objectCategory, typeof(BaseDoor), Strings.strDoorPlural, true);

            // The helper type is registered with the flag false. The next statement attaches three
            // sub-type labels to it in the same category's BaseObjectSubTypes, keyed by the type.
            Application.RegisterBaseObjectType(objectCategory, typeof(CaltaRa.Elements.Openings.AdditionalElementVisibilityHelper), Strings.strAddtionalOpeningElementsProps, false);
            objectCategory.BaseObjectSubTypes.Add(typeof(CaltaRa.Elements.Openings.AdditionalElementVisibilityHelper),
                new string[] { Strings.strShutterPlural, Strings.strLintelPlural, Strings.strFolds, });


            Application.RegisterBaseObjectType(objectCategory, typeof(BaseInternalCladding), Strings.strInternalCladding, true);

            // The roof category uses the same find-or-create pattern as finishings. Its Name is
            // used later for the roof static-type registrations.
            BaseObjectCategory objectCategoryRoof = Application.Categories.FindCategoryByName(strCatRoof, false);
            if (objectCategoryRoof == null) {
                objectCategoryRoof = new BaseObjectCategory(null, strCatRoof, true, true, true);
            }

            Application.RegisterBaseObjectType(objectCategoryRoof, typeof(BaseRoofWindow), Strings.strRoofWindowPlural, true);
            Application.RegisterBaseObjectType(objectCategoryRoof, typeof(BaseSolarPanel), Strings.strSolarPanelPlural, true);
            Application.RegisterBaseObjectType(objectCategoryRoof, typeof(BaseSolarPlant), Strings.strSolarPlantPlural, true);
            // The solar plant gets two sub-type labels, one for panels and one for roof mounting.
            objectCategoryRoof.BaseObjectSubTypes.Add(typeof(BaseSolarPlant), new string[] { Strings.strSolarPanelPlural, Strings.strRoofMounting, });

            // Terrain types are registered by the plain category name string, like the
            // construction types above.
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.BEstate), Strings.strEstate, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.BaseTerrain), Strings.strTerrain, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementPath), Strings.strTerrainElementPath, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementBed), Strings.strTerrainElementBed, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementTerrace), Strings.strTerrainElementTerrace, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementWater), Strings.strTerrainElementWater, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.BaseTerrainShaper), Strings.strTerrainShaper, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainFormHeightPoint), Strings.strTerrainFormHeightPointPlural, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainFormHeightLine), Strings.strTerrainFormHeightLinePlural, true);
            // Besides its type registration, BaseTerrain gets a separate border properties object
            // registered for it.
            Application.RegisterBasePropertiesObject(new CaltaRa.Elements.Terrain.TerrainBorderProperties(typeof(CaltaRa.Elements.Terrain.BaseTerrain), 1));

            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.BaseFence), Strings.strFencePlural, true);
            Application.RegisterBaseObjectType(strCatTerrain, typeof(CaltaRa.Elements.Terrain.OuterWall), Strings.strOuterWallPlural, true);

            // room walls
            Application.RegisterBaseObjectType(strCatConstruction, typeof(CaltaRa.Elements.DivideRoomWall), Strings.strDivideRoomWallPlural, true);

            // labels
            Application.RegisterBaseObjectType(strCatLabel, typeof(CaltaRa.Model.BRoomText), CaltaRa.Resources.Strings.strRoomTextSingular, true);
            // Label types for sills, stairs and terrain height points go into the labels category,
            // after the room text type.
            Application.RegisterBaseObjectType(strCatLabel, typeof(CaltaRa.Elements.Openings.BSillText), CaltaRa.Resources.Strings.strSillTextSingular, true);
            Application.RegisterBaseObjectType(strCatLabel, typeof(CaltaRa.Elements.Stair.BStairText), CaltaRa.Resources.Strings.strStairTextSingular, true);
            Application.RegisterBaseObjectType(strCatLabel, typeof(CaltaRa.Elements.Terrain.BHeightPointText), CaltaRa.Resources.Strings.strTerrainHeightTextSingular, true);

            // Unlike the finishings and roof lookups, this one passes true and is not followed by
            // a null check. The result is used directly here and again for the multi-measurement
            // registration further down.
            BaseObjectCategory objectCatMeasure = Application.Categories.FindCategoryByName(CyCore.ResourceHelper.GetString("CategoryText_MeasureTools"), true);
            Application.RegisterBaseObjectType(objectCatMeasure, typeof(CaltaRa.Elements.Openings.BOpeningMeasureText), CaltaRa.Resources.Strings.strAxialMeasurement, true);

            // A text properties object is registered for BaseOpening with the index argument 0.
            // The child text position further down uses 1.
            Application.RegisterBasePropertiesObject(new CyCore.Text.TextProperties(typeof(CaltaRa.Elements.BaseOpening), 0));

            // -------------------- 3D --------------------------

            BaseObjectCategory objectCatGraphics3D = Application.Categories.FindCategoryByType(typeof(CyCore.Graphics3D.BMeshObject));
            // The 3D types are registered only when some category already holds BMeshObject. If
            // none does, solid construction, solid subtraction and railing are not registered by
            // this method at all.
            if (objectCatGraphics3D != null) {
                Application.RegisterBaseObjectType(objectCatGraphics3D, typeof(CaltaRa.Elements.BaseSolidConstruction), CaltaRa.Resources.Strings.strSolidConstructionPlural, true);
                Application.RegisterBaseObjectType(objectCatGraphics3D, typeof(CaltaRa.Elements.BaseSolidSubtraction), CaltaRa.Resources.Strings.strSolidSubtractionPlural, true);
                
                Application.RegisterBaseObjectType(objectCatGraphics3D, typeof(CaltaRa.Elements.BaseRailing), CaltaRa.Resources.Strings.strHandrailPlural, true);
            }

            // Static-type registration comes after all base-object registrations above. The first
            // argument is true for every AEC type in this block and false for the 3D types further
            // down.
            RegisterStaticType(true, strCatConstruction, typeof(BaseWall), Strings.strWallPlural);
            RegisterStaticType(true, strCatConstruction, typeof(BaseCeiling), Strings.strCeilings);
            RegisterStaticType(true, strCatConstruction, typeof(BaseFloor), Strings.strFloorPlural);
            RegisterStaticType(true, strCatConstruction, typeof(BaseSupport), Strings.strSupports);
            RegisterStaticType(true, strCatConstruction, typeof(BaseFoundation), Strings.strFoundations);
            RegisterStaticType(true, strCatConstruction, typeof(BaseChimney), Strings.strChimneys);
            RegisterStaticType(true, strCatConstruction, typeof(BaseHole), Strings.strHolePlural);
            RegisterStaticType(true, strCatConstruction, typeof(BaseCutOut), Strings.strCutOutPlural);
            RegisterStaticType(true, strCatConstruction, typeof(BaseBearer), Strings.strBearers);
            RegisterStaticType(true, strCatFinishings, typeof(BaseWindow), Strings.strWindowPlural);
            RegisterStaticType(true, strCatFinishings, typeof(BaseWindowConstruction), Strings.strWindowConstructionPlural);
            RegisterStaticType(true, strCatFinishings, typeof(BaseDoor), Strings.strDoorPlural);
            RegisterStaticType(true, strCatFinishings, typeof(CaltaRa.Elements.BaseInternalCladding), CaltaRa.Resources.Strings.strInternalCladding);

            RegisterStaticType(true, strCatTerrain, typeof(CaltaRa.Elements.Terrain.BaseTerrain), Strings.strTerrain);
            RegisterStaticType(true, strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementPath), Strings.strTerrainElementPath);
            RegisterStaticType(true, strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementBed), Strings.strTerrainElementBed);
            RegisterStaticType(true, strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementTerrace), Strings.strTerrainElementTerrace);
            RegisterStaticType(true, strCatTerrain, typeof(CaltaRa.Elements.Terrain.TerrainElementWater), Strings.strTerrainElementWater);
            RegisterStaticType(true, strCatTerrain, typeof(CaltaRa.Elements.Terrain.BEstate), Strings.strEstate);

            // Roof static types take the name of whichever roof category was found or created
            // above. BaseRoof and BaseDormer are registered here only as static types and not
            // through RegisterBaseObjectType.
            RegisterStaticType(true, objectCategoryRoof.Name, typeof(CaltaRa.Elements.BaseRoof), CaltaRa.Resources.Strings.strRoofPlural);
            RegisterStaticType(true, objectCategoryRoof.Name, typeof(CaltaRa.Elements.BaseDormer), CaltaRa.Resources.Strings.strDormerPlural);
            RegisterStaticType(true, objectCategoryRoof.Name, typeof(CaltaRa.Elements.BaseRoofWindow), Strings.strRoofWindowPlural);
            RegisterStaticType(true, objectCategoryRoof.Name, typeof(CaltaRa.Elements.BaseSolarPanel), Strings.strSolarPanelPlural);

            if (objectCatGraphics3D != null) {
                // BMeshObject is registered as a static type only if its category contains it. Its
                // display name is then taken from the category's stored entry via GetByKey rather
                // than from a resource string.
                if (objectCatGraphics3D.BaseObjectTypes.ContainsKey(typeof(CyCore.Graphics3D.BMeshObject))) {
                    RegisterStaticType(false, objectCatGraphics3D.Name, typeof(CyCore.Graphics3D.BMeshObject), objectCatGraphics3D.BaseObjectTypes.GetByKey(typeof(CyCore.Graphics3D.BMeshObject)));
                }
                // Solid construction is registered as a static type with the 3D category's name.
                // Solid subtraction and railing, registered above, are not.
                RegisterStaticType(false, objectCatGraphics3D.Name, typeof(CaltaRa.Elements.BaseSolidConstruction), CaltaRa.Resources.Strings.strSolidConstructionPlural);
            }

            // measure
            Application.RegisterBaseObjectType(objectCatMeasure, typeof(CaltaRa.MultiMeasurement.BMeasureMultiAEC), CaltaRa.Resources.Strings.strFullMeasurementSingular, true);

            // The graphics 2D category is looked up with false and, unlike the finishings and roof
            // categories, is not created when missing. It is used directly in the next
            // registration and for the sub-type labels at the end.
            BaseObjectCategory objectCategoryTextPlacement = Application.Categories.FindCategoryByName(CyCore.ResourceHelper.GetString("strCatGraphics2D"), false);

            Application.RegisterBaseObjectType(objectCategoryTextPlacement, typeof(CyCore.Text.BChildTextPosition), CyCore.ResourceHelper.GetString("strChildTextPositionPlural"), true);
            // This single txtProps instance is registered for BChildTextPosition and then also
            // passed into ChildTextPositionProperties, so both registrations share the same
            // object.
            CyCore.Text.TextProperties txtProps =  new CyCore.Text.TextProperties(typeof(CyCore.Text.BChildTextPosition), 1);
            
            Application.RegisterBasePropertiesObject(txtProps);


            Application.RegisterBasePropertiesObject(new CyCore.Text.ChildTextPositionProperties(0, txtProps));

            // Child text positions get sub-type labels for walls and window constructions.
            objectCategoryTextPlacement.BaseObjectSubTypes.Add(typeof(CyCore.Text.BChildTextPosition),
                new string[] { Strings.strWallPlural, Strings.strWindowConstructionPlural, });
        }

        #endregion //Initialize

        #region UpdateFunctions


        /// <summary>
        /// Returns null for a null document. Only the document group's top-level objects are
        /// searched, for foils whose Name equals InternalAECFoilName, and only the direct children
        /// of those foils are checked. The first BEnvironment found is returned; nested foils are
        /// never searched, and null results when nothing matches.
        /// </summary>
        public static CaltaRa.Model.BEnvironment GetEnvironment(CyCore.Document doc) {
            if (doc == null)
                return null;

            foreach (IBaseObject obj in doc.DocumentGroup.BaseObjectList) {
                BFoil foil = obj as BFoil;
                if (foil != null && foil.Name == AECModelNode.InternalAECFoilName) {
                    foreach (IBaseObject child in foil.BaseObjectList) {
                        BaseObject env = child as BaseObject;
                        if (env is CaltaRa.Model.BEnvironment)
                            return env as CaltaRa.Model.BEnvironment;
                    }
                }

            }

            return null;
        }

        /// <summary>
        /// Looks for the foil by reference among the direct children of each story's foil list,
        /// going through buildings and stories in order. It returns the first matching story's
        /// Props.Height.
        /// </summary>
        public static double GetHeightFromFoil(Document doc, CyCore.BFoil foil) {
            CaltaRa.Model.BEnvironment env = GetEnvironment(doc);

            // 2.8 is the fallback both when no environment exists and when no story holds the foil
            // directly, so callers cannot tell these cases from a real height of 2.8. Because
            // nested foils are not searched here, a foil nested inside a story foil also yields
            // 2.8, even though GetStoryFromFoil(Document, BFoil) would find its story.
            if (env == null)
                return 2.8;

            foreach (CaltaRa.Model.BBuilding building in env.Buildings) {
                foreach (CaltaRa.Model.BStory story in building.Stories) {
                    foreach (IBaseObject child in story.Foils.BaseObjectList) {
                        BFoil foilRes = child as BFoil;
                        if (foilRes != null && foilRes == foil) {
                            return story.Props.Height;
                        }
                    }
                }

            }

            return 2.8;
        }

        /// <summary>
        /// returns true if the opening is bigger than the story, in that case --- by the baustoffbaukasten algorithm ---
        /// the opening should only be visible on the first story (the one with the bottom point of the opening in it)
        /// </summary>
        public static bool OpeningOverlapsStory(CaltaRa.Elements.BaseOpening opening, CyCore.BFoil foil) {

            // Returns false for a null opening, an opening without a document, or a queried foil
            // that belongs to no story.
            if (opening == null || opening.Document == null)
                return false;

            CaltaRa.Model.BStory inquiredStory = GetStoryFromFoil(opening.Document, foil);

            if (inquiredStory == null)
                return false;

            // The story holding the opening's own foil is treated as the bottom story. If that
            // foil is in no story, the queried story is used instead.
            CaltaRa.Model.BStory bottomStory = GetStoryFromFoil(opening.Document, opening.Foil);

            if (bottomStory == null)
                bottomStory = inquiredStory;

            // The opening's top is the bottom story's level plus the opening height plus a parapet
            // height. Example: level 0, height 2.5 and a window parapet of 0.9 give 3.4, which
            // exceeds 0 + 2.8 for a 2.8-high story at level 0, so the result is true.
            double openingCeiling = bottomStory.Level + opening.Height;

            // Only the first matching type in this chain adds its parapet height. Any other
            // BaseOpening subtype adds nothing.
            if (opening is BaseWindowConstruction)
                openingCeiling += (opening as BaseWindowConstruction).WindowProps.ParapetHeight;
            else if (opening is BaseWindow)
                openingCeiling += (opening as BaseWindow).WindowProps.ParapetHeight;
            else if (opening is BaseHole)
                openingCeiling += (opening as BaseHole).HoleProps.ParapetHeight;
            else if (opening is BaseDoor)
                openingCeiling += (opening as BaseDoor).DoorProps.ParapetHeight;


            // The comparison is strict, so an opening whose top equals the story's top (level plus
            // height) does not count as overlapping.
            return openingCeiling > inquiredStory.Level + inquiredStory.Height;
        }

        /// <summary>
        /// Tests only axis-aligned top-view bounding boxes, so a true result means the boxes touch,
        /// not that the outlines do. A diagonal wall has a large box, and an opening near it can
        /// count as a hit without touching the wall. Returns false if either argument is null.
        /// </summary>
        public static bool OpeningHitsWall(CaltaRa.Elements.BaseOpening opening, CaltaRa.Elements.BaseWall wall) {
            if (opening == null || wall == null)
                return false;

            // The opening's top-view polygon is built in the Z axis plane and moved into place
            // with the opening's transformation matrix before its box is taken, so the box is
            // compared in the same frame as the wall edges.
            Poly2 openingPoly = new Poly2(opening.GetTopViewPoly(), AxisType.Z);
            openingPoly.Transform(opening.Transformation.Matrix);


            BBox2 openingBox = openingPoly.GetBBox();     


            // If the wall has no top-view edges yet, its primal geometry is built here, so this
            // query can change the wall's state as a side effect.
            if (wall.TopViewEdges == null)
                wall.BuildPrimalGeometry(false);

            BBox2 wallBox = wall.TopViewEdges.GetBBox();


            // Counts either the opening box lying inside the wall box or the two boxes
            // intersecting.
            if (openingBox.IsInside(wallBox) || openingBox.Intersect(wallBox))
                return true;

            return false;
        }

        /// <summary>
        /// this queries if any foil being part of a story (being part of the building being part of the environment) is or contains this foil.
        /// </summary>
        public static BStory GetStoryFromFoil(Document doc, CyCore.BFoil foil) {
            CaltaRa.Model.BEnvironment env = GetEnvironment(doc);
            if (env == null)
                return null;

            foreach (CaltaRa.Model.BBuilding building in env.Buildings) {
                foreach (CaltaRa.Model.BStory story in building.Stories) {
                    // foilInList recurses, so a foil nested at any depth below a story's foil list
                    // is matched. The first story in building and story order wins, and null is
                    // returned when there is no environment or no match.
                    if (foilInList(story.Foils.BaseObjectList, foil))
                        return story;
                }

            }

            return null;                  
        }

        /// <summary>
        /// Depth-first search by reference equality. Non-foil objects are skipped, and each foil is
        /// compared before its children are searched. A null foilToCheck never matches, because
        /// only non-null foils are compared, so the result is false.
        /// </summary>
        private static bool foilInList(BaseObjectCollList list, BFoil foilToCheck) {
            foreach (IBaseObject obj in list) {
                BFoil checkFoil = obj as BFoil;
                if (checkFoil != null) {
                    if (checkFoil == foilToCheck)
                        return true;
                    else
                        if (foilInList(checkFoil.BaseObjectList, foilToCheck))
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// this method can be used to get the story IF an AECStoryFoil is given, which isn't enough - some objects are IN the foil, but they're not the foil themselves.
        /// for getting the real story, use the method with the foil...
        /// </summary>        
        public static BStory GetStoryFromFoil(Document doc, Guid foilGuid) {
            // Only the direct children of each story's foil list are compared, by ObjectGuid. An
            // object's own guid or a nested foil's guid therefore returns null.
            CaltaRa.Model.BEnvironment env = GetEnvironment(doc);
            if (env == null)
                return null;

            foreach (CaltaRa.Model.BBuilding building in env.Buildings) {
                foreach (CaltaRa.Model.BStory story in building.Stories) {
                    foreach (IBaseObject child in story.Foils.BaseObjectList) {
                        CyCore.BFoil foilRes = child as CyCore.BFoil;
                        if (foilRes != null && foilRes.ObjectGuid == foilGuid)
                            return story;
                    }
                }
            }

            return null;
        }


        /// <summary>
        /// called when a dormer has been changed - does NOT work the other way round!
        /// </summary>        
        public static void UpdateDormer(CaltaRa.Elements.BaseDormer dormer) {
            if (dormer == null)
                return;

            // The args are built from the dormer's document. An invalid args object ends the call
            // before any update begins.
            UpdateIntersectionArgs args = new UpdateIntersectionArgs(dormer.Document);

            if (!args.IsValid)
                return;

            // This is the only call in this file that passes true as the second argument to
            // BeginIntersectionUpdate. The returned flag must be handed back to
            // EndIntersectionUpdate in the finally block.
            bool isLoading = BeginIntersectionUpdate(args, true);

            try {

                // Collects the undo entries produced by the remove and add calls for every wall in
                // the loop.
                BaseObjectCollList undoList = new BaseObjectCollList();

                // current story as reference...
                BStory inquiredStory = args.Environment.CurrentBuilding.CurrentStory;

                // Only children that are BaseWall are processed. Each wall is reset, removed from
                // the intersections on the current story's current foil, re-added with
                // IntersectionMode.Always, and rebuilt. Removing before adding keeps old joins
                // from surviving next to the new ones.
                foreach (IAECElement child in dormer.Children) {
                    BaseWall wall = child as BaseWall;

                    if (wall != null) {
                        wall.Reset(); // zur Sicherheit die Geometrie zurücksetzen.

                        WallIntersector.RemoveOneWallEx(wall, inquiredStory.CurrentFoil, inquiredStory, false, undoList);

                        WallIntersector.AddOneWall(wall, inquiredStory.CurrentFoil, IntersectionMode.Always, false, false, undoList);
                        wall.Rebuild(false, false);
                    }
                }

                // Terrain clipping runs inside the try block, before this method's
                // EndIntersectionUpdate. It opens its own Begin/End pair around the rebuild.
                UpdateClipping(args.Document);
            } finally {
                EndIntersectionUpdate(args, isLoading);
            }
        }

        /// <summary>
        /// schneidet den Terrain auf den "Baukörper" zu, falls etwas am Gebäude verändert wird.
        /// </summary>
        public static void UpdateClipping(CyCore.Document doc) {

            // The walls are rebuilt first, then the terrain object, so the terrain is clipped
            // against the updated building.
            UpdateIntersectionArgs args = new UpdateIntersectionArgs(doc);

            if (!args.IsValid)
                return;

            bool isLoading = BeginIntersectionUpdate(args);

            try {
                // RebuildWalls is given null as its second argument.
                RebuildWalls(args, null);

                CaltaRa.Model.BTerrain terrain = args.Environment.Terrain;

                // The early returns leave the try block, so EndIntersectionUpdate in finally still
                // runs when there is no terrain or terrain object.
                if (terrain == null)
                    return;

                CaltaRa.Elements.Terrain.BaseTerrain terrainObj = terrain.TerrainObject;

                if (terrainObj == null)
                    return;

                terrainObj.Rebuild(false);
            } finally {
                EndIntersectionUpdate(args, isLoading);
            }
        }


        /// <summary>    
        /// updates one wall --- geometry probably changed and the intersections have to be rebuilt.
        /// </summary>
        /// <param name="wall">wall to update</param>
        /// <param name="transformed">true: rebuild all geocalcpoints</param>
        /// <param name="reactive">true: suspended recalc/refresh</param>
        public static void UpdateOneWall(CaltaRa.Elements.BaseWall wall, bool transformed, bool reactive) {
            // Unlike the other entry points, this one does not call BeginIntersectionUpdate or
            // EndIntersectionUpdate itself; it passes the valid args straight to RejoinWall.
            if (wall == null)
                return;

            UpdateIntersectionArgs args = new UpdateIntersectionArgs(wall.Document);

            if (!args.IsValid)
                return;

            RejoinWall(args, wall, transformed, reactive);
        }

        /// <summary>
        /// This overload passes false for transformed, so the geometry calculation points are not
        /// rebuilt.
        /// </summary>
        public static void UpdateOneWall(CaltaRa.Elements.BaseWall wall, bool reactive) {
            UpdateOneWall(wall, false, reactive);
        }


        public static void UpdateIntersection(CaltaRa.Elements.AECElement element, CyCore.BaseObjectEventDescription reason, bool reactive) {
            // The element is not null-checked, so a null element throws here on the Document
            // access.
            Document doc = element.Document;

            if (doc == null)
                return;

            CaltaRa.Model.BEnvironment environmemt = GetEnvironment(doc);

            if (environmemt == null)
                return;

            // Created and CreatedForUndo insert the element. Deleted and DeletedForUndo remove it
            // with a null foil. Updated calls ChangeElement with only the reactive flag. Move,
            // rotate, scale and transform call ChangeElement with true, reactive and false. Any
            // other reason is ignored.
            switch (reason) {
                case BaseObjectEventDescription.Created:
                case BaseObjectEventDescription.CreatedForUndo:
                    InsertElement(element);
                    break;
                case BaseObjectEventDescription.Deleted:
                case BaseObjectEventDescription.DeletedForUndo:
                    RemoveElement(element, null);
                    break;
                case BaseObjectEventDescription.Updated:
                    ChangeElement(element, reactive);
                    break;
                case BaseObjectEventDescription.Moved:
                case BaseObjectEventDescription.Rotated:
                case BaseObjectEventDescription.Scaled:
                case BaseObjectEventDescription.Transformed:
                    ChangeElement(element, true, reactive, false);
                    break;
                default:
                    break;
            }
        }
        #endregion //UpdateFunctions

        #region InsertRemoveFunctions

        public static void InsertElement(CaltaRa.Elements.AECElement element) {

            // Returns when the element is null or reports that the AEC manager does not handle its
            // intersections.
            if (element == null || !element.IsHandledByAECManagerIntersection())
                return;

            UpdateIntersectionArgs args = new UpdateIntersectionArgs(element.Document);

            if (!args.IsValid)
                return;

            bool isLoading = BeginIntersectionUpdate(args);

            try {
                // Terrain elements and terrain shapers are added to the environment in a separate
                // if, so the type chain below still runs for them.
                if (element is BaseTerrainElement || element is CaltaRa.Elements.Terrain.BaseTerrainShaper)
                    AddTerrainElement(args.Environment, element);

                // Bearers and strip foundations are excluded from the wall branch so they reach
                // their own branches further down. The order of the chain matters: an element that
                // is an IMutatorObject and also a strip foundation or foundation goes to
                // InitUpdate, because that branch is checked first.
                if (element is BaseWall && !(element is BaseBearer) && !(element is BaseStripFoundation))
                    AddWallIntersections(args, element as BaseWall, true);
                else if (element is CaltaRa.Elements.Roof.AECRoofElement)
                    PrivUpdateRoofElementIntersections(args, element as CaltaRa.Elements.Roof.AECRoofElement);
                else if (element is BaseOpening)
                    HandleOpeningAdded(args, element as BaseOpening);
                else if (element is BaseCeiling)
                    PrivUpdateCeilingIntersections(args, element as BaseCeiling);
                else if(element is BaseChimney)
                    ClipChimneyToHoleInRoof(args, element as BaseChimney);
                else if (element is BaseSupport)
                    UpdateSupportApertures(args, element as BaseSupport);
                else if(element is BaseFloor)
                    UpdateIntersectionOfFloor(args, element as BaseFloor);
                else if (element is BaseBearer)
                    AddBearerIntersections(args, element as BaseBearer);
                else if (element is CyCore.IMutatorObject)
                    InitUpdate(args, element as IMutatorObject);                    
                else if (element is BaseStripFoundation)                    
                    RejoinStripFoundation(args, element as BaseStripFoundation, true);
                else if (element is BaseFoundation)
                    ClipPointFoundation(args, element as BaseFoundation);

            } finally {
                EndIntersectionUpdate(args, isLoading);
            }
        }

        public static void RemoveElement(CaltaRa.Elements.AECElement element, CyCore.BFoil foil) {
            // Same guard as InsertElement. The foil argument is passed on to the wall, bearer,
            // support, foundation and strip foundation handlers; UpdateIntersection always passes
            // null.
            if (element == null || !element.IsHandledByAECManagerIntersection())
                return;

            UpdateIntersectionArgs args = new UpdateIntersectionArgs(element.Document);

            if (!args.IsValid)
                return;

            bool isLoading = BeginIntersectionUpdate(args);

            try {
                // The terrain branch is part of this else-if chain, unlike in InsertElement. A
                // removed roof updates the rooted roof intersections, and a removed dormer updates
                // the roof element intersections.
                if (element is BaseWall && !(element is BaseBearer) && !(element is BaseStripFoundation))
                    RemoveWallIntersections(args, element as BaseWall, foil);
                else if (element is BaseBearer)
                    RemoveBearerIntersections(args, element as BaseBearer, foil);
                else if (element is BaseRoof)
                    PrivUpdateRoofRootedIntersections(args, element as BaseRoof);
                else if (element is BaseDormer)
                    PrivUpdateRoofElementIntersections(args, element as BaseDormer);
                else if (element is BaseOpening)
                    HandleOpeningRemoved(args, element as BaseOpening);
                else if (element is BaseCeiling)
                    PrivUpdateCeilingWallIntersections(args, element as BaseCeiling);
                else if (element is BaseChimney)
                    ClipUponChimney(args, element as BaseChimney);
                else if (element is BaseSupport)
                    UpdateSupportWithFoil(args, element as BaseSupport, foil);
                else if (element is BaseTerrainElement || element is CaltaRa.Elements.Terrain.BaseTerrainShaper)
                    RemoveTerrainElement(args.Environment, element);
                else if (element is BaseFoundation)
                    PrivUpdateFoilIntersections(args, element as BaseFoundation, foil, true);
                else if (element is BaseStripFoundation)
                    RemoveStripFoundationJoins(args, element as BaseStripFoundation, foil, true);
                else if (element is CyCore.IMutatorObject)
                    FinalizeUpdate(args, element as IMutatorObject);

                // Returning here still runs the finally block, so EndIntersectionUpdate is called.
                return;
            } catch (Exception ex) {
                // An exception from any removal handler is logged with only its message and is not
                // rethrown, so callers do not see the failure. The finally block still ends the
                // update.
                Logging.Log("AECManager.RemoveElement", ex.Message);
            } finally {
                EndIntersectionUpdate(args, isLoading);
            }

        }

        #endregion //InsertRemoveFunctions
    }

    #endregion //AEC Initializing Manager Class
}
