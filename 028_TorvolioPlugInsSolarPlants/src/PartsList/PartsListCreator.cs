/*
 * Builds the bill of materials for a solar plant into a SolarPlantPartsListProperties.
 * UpdatePartsList derives profiles, anchors, clamps and modules from a roof mounting result.
 * CreatePartsListFromArea and FixAfterImportOrCopy derive them from a solar area's grid mounting
 * info, with extra handling for the two generic flat-roof property types. Both paths fill the
 * static _partsListItems list through AddToPartsList, which merges entries by article number and
 * rounds up to whole units, then copy that list into the target's ItemList. Profile counts come
 * from ComputeQuantity, which cuts required lengths into stock lengths and packs the leftovers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore.Export;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.PlugIns.SolarPlants.Plants;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    /// <summary>
    /// Every method is static and writes into one shared list, so one build must finish before the
    /// next one starts.
    /// </summary>
    public static class PartsListCreator
    {
        /// <summary>
        /// Working list for the build in progress; it is reset at the start of each entry point and
        /// copied into the target's ItemList at the end.
        /// </summary>
        private static BaseList<PartsListItem> _partsListItems;

        internal static void UpdatePartsList(BaseSolarPlantProperties plantProps, RoofMountingProfileSystemProperties profileSettings,
            SolarPlantPartsListProperties partsListProps)
        {
            // Created once, then only cleared on later calls.
            if (_partsListItems == null)
            {
                _partsListItems = new BaseList<PartsListItem>();
            }
            else
            {
                _partsListItems.Clear();
            }

            CreateRoofMountingSystem(profileSettings, plantProps, partsListProps);

            partsListProps.PartsList.ItemList.CopyValuesFrom(_partsListItems);
        }

        /// <summary>
        /// After an import or copy the parts list of a solar area is built again from the area
        /// itself, so it matches the copied grid; other objects keep theirs.
        /// </summary>
        internal static void FixAfterImportOrCopy(Torvolio.CyCore.BaseObject baseObject, SolarPlantPartsListProperties partsListProps)
        {
            BaseSolarArea area = baseObject as BaseSolarArea;
            if (area != null && partsListProps != null)
            {
                CreatePartsListFromArea(area, partsListProps);
            }
        }

        internal static void CreatePartsListFromArea(BaseSolarArea solarPlant, SolarPlantPartsListProperties partsListProps)
        {
            // The target's own list is cleared first, so every return below, including the early
            // one, leaves the target without its old items.
            _partsListItems = partsListProps.PartsList.ItemList;
            _partsListItems.Clear();

            string moduleArticleName = string.Empty;

            // From here on items go into a fresh list, and the target's ItemList is refilled only
            // by the copy at the end.
            _partsListItems = new BaseList<PartsListItem>();

            ISolarAreaMountingInfo mountingInfo = solarPlant.Props.Grid.IMountingInfo;

            PlantBaseArticle profile = null;

            // With no plant properties and no modules there is nothing to list, and the target
            // stays empty.
            if (solarPlant.IPlantProperties == null && mountingInfo.ModuleCntCommon == 0)
            {
                return;
            }

            DoubleList profileAxisLengths = null;
            // If the horizontal axis lengths can't be computed, the exception is dropped and the
            // lengths stay null, which skips the flat-roof profile and both clamp entries.
            try
            {
                profileAxisLengths = mountingInfo.GetProfileAxisLengths(eProfileMountingType.horizontal);
            }
            catch { }


            // At most one of these two is non-null, and each later conditional takes the file or
            // id from whichever one was found.
            Flat.GenericFlatOpposed.GenericFlatOpposedProperties genericFlatOpposed = null;
            Flat.GenericFlatStandard.GenericFlatProperties genericFlatStandard = solarPlant.IPlantProperties as Flat.GenericFlatStandard.GenericFlatProperties;
            if (genericFlatStandard == null)
            {
                genericFlatOpposed = solarPlant.IPlantProperties as Flat.GenericFlatOpposed.GenericFlatOpposedProperties;
            }

            if (genericFlatStandard != null || genericFlatOpposed != null)
            {
                moduleArticleName = Path.GetFileName(mountingInfo.ModuleFile);
                // GetFileNameWithoutExtension returns null only for a null path, so this tests
                // that a horizontal profile file is set; the article itself is looked up by a
                // fixed catalog number.
                if (Path.GetFileNameWithoutExtension(genericFlatStandard != null ? genericFlatStandard.ProfileFileH : genericFlatOpposed.ProfileFileH) != null)
                {
                    profile = CreateArticle("4537");
                }
                if (profile != null && profileAxisLengths != null)
                {
                    int profileAmount = ComputeQuantity(profileAxisLengths, out _, profile.Length);
                    AddToPartsList(profile, profileAmount, partsListProps.FlatRoofProfileRmPrice);
                }

                // A count of zero passes this test, but AddToPartsList then adds nothing.
                if (mountingInfo.StandsCnt > -1)
                {
                    CreateStandingPieceArticle(Path.GetFileName(genericFlatStandard != null ? genericFlatStandard.StandFile : genericFlatOpposed.StandFile),
                        mountingInfo.StandsCnt, partsListProps.StandPrice);
                }
                // Two end clamps are added per profile axis. For mid clamps, 10 modules on 4 axes
                // give (10 - 4 / 2) * 2 = 16, with integer division on the axis count.
                if (profileAxisLengths != null)
                {
                    AddToPartsList(genericFlatStandard != null ? genericFlatStandard.EndClampId : genericFlatOpposed.EndClampId,
                        profileAxisLengths.Count * 2, partsListProps.EndClampPrice);
                    AddToPartsList(genericFlatStandard != null ? genericFlatStandard.MidClampId : genericFlatOpposed.MidClampId,
                        (mountingInfo.ModuleCntCommon - profileAxisLengths.Count / 2) * 2, partsListProps.MidClampPrice);
                }
            }

            ModuleArticle moduleArticle = CreateModuleArticle(Path.GetFileNameWithoutExtension(moduleArticleName)) as ModuleArticle;
            // If no catalog panel matches, an article is built from the loaded module file's world
            // extents, named after the file, with "_1" appended for the article number.
            if (moduleArticle == null && File.Exists(mountingInfo.ModuleFile))
            {
                Vector3 dimensions = SceneManager.LoadSceneNode(mountingInfo.ModuleFile).GetWorldExtends();
                moduleArticle = new ModuleArticle(dimensions.x, dimensions.y, 100, false, mountingInfo.ModuleFile)
                {
                    Depth = dimensions.z,
                    ArticleName = Path.GetFileNameWithoutExtension(mountingInfo.ModuleFile),
                    ArticleNumber = Path.GetFileNameWithoutExtension(mountingInfo.ModuleFile) + "_1"
                };
            }

            int moduleAmount = solarPlant.Props.Grid.IMountingInfo.ModuleCntCommon;

            // Opposed layouts list twice ModuleCntCommon modules.
            if (genericFlatOpposed != null)
            {
                moduleAmount *= 2;
            }

            if (moduleArticle != null)
            {
                AddToPartsList(moduleArticle, moduleAmount,partsListProps.ModulePrice);
            }

            partsListProps.PartsList.ItemList.CopyValuesFrom(_partsListItems);
        }

        private static void CreateRoofMountingSystem(RoofMountingProfileSystemProperties profileSettings,
            BaseSolarPlantProperties plantProps, SolarPlantPartsListProperties partsListProps)
        {
            // Without a configured module nothing is added at all, not even profiles or clamps.
            if (profileSettings.SystemSettings.Module == null)
            {
                return;
            }
            //order of parameters determines whether profiles are frame profiles or standard profiles
            if (profileSettings.ProfileDirection == MountingDirection.Horizontal)
            {
                AddProfilesToPartsList(plantProps, profileSettings.ProfileId, profileSettings.CrossProfileId, partsListProps);
            }
            else
            {
                AddProfilesToPartsList(plantProps, profileSettings.CrossProfileId, profileSettings.ProfileId, partsListProps);
            }

            //Anchors
            AddToPartsList(profileSettings.AnchorId, plantProps.MountingResult.AnchorPositions.Count,
                partsListProps.AnchorPrice);

            //End Clamps
            AddToPartsList(profileSettings.ClampId, plantProps.MountingResult.EndClampPositions.Count,
                partsListProps.EndClampPrice);

            //Middle Clamps
            AddToPartsList(profileSettings.MidClampId, plantProps.MountingResult.MidClampPositions.Count,
                partsListProps.MidClampPrice);

            //Modules
            profileSettings.SystemSettings.Module.Price = partsListProps.ModulePrice;
            
            // Modules bypass AddToPartsList, so this item is never merged with another and gets no
            // Position. The module price is written onto the settings' own module object.
            PlantPartsListItem module = new PlantPartsListItem(profileSettings.SystemSettings.Module, Guid.Empty)
            {
                AmountNet = plantProps.GetNumberOfModules()
            };
            // Example: 25 modules with UnitAmount 10 give Amount 3.
            module.Amount = Math.Ceiling(module.AmountNet / profileSettings.SystemSettings.Module.UnitAmount);
            _partsListItems.Add(module);
        }

        /// <summary>
        /// The first id is counted against the horizontal profile axes and the second against the
        /// vertical ones. The price each one gets swaps with IsProfileHorizontalBottom.
        /// </summary>
        private static void AddProfilesToPartsList(BaseSolarPlantProperties plantProps,
            string profileId, string profileIdC, SolarPlantPartsListProperties partsListProps)
        {
            if (profileId != null)
            {
                PlantBaseArticle profileArticle = CreateArticle(profileId);
                // An unknown first id returns here, so the second profile is skipped too.
                if (profileArticle == null) return;

                int count = ComputeQuantity(plantProps.MountingResult.ProfileAxesH, out int _, profileArticle.Length);
                AddToPartsList(profileArticle, count,
                    plantProps.MountingData.IsProfileHorizontalBottom
                        ? partsListProps.ProfileRmPrice
                        : partsListProps.UpperProfileRmPrice);
            }

            if (!string.IsNullOrEmpty(profileIdC))
            {
                // Looked up and cloned directly, the same way CreateArticle handles non-module
                // articles.
                PlantBaseArticle profileArticleC = PartsListHandler.AssemblySystemArticles.Find(a => a.ArticleNumber == profileIdC.ToString())?.Clone() as PlantBaseArticle;

                if (profileArticleC != null)
                {
                    int count = ComputeQuantity(plantProps.MountingResult.ProfileAxesV, out int _, profileArticleC.Length);

                    AddToPartsList(profileArticleC, count,
                        plantProps.MountingData.IsProfileHorizontalBottom
                            ? partsListProps.UpperProfileRmPrice
                            : partsListProps.ProfileRmPrice);
                }
            }
        }

        /// <summary>
        /// Turns each length into a line along x so the line-based overload can measure it.
        /// </summary>
        private static int ComputeQuantity(DoubleList lengths, out int minCount, double actArticleLength)
        {
            //only horizontal or vertical lines
            Line3List normedLengths = new Line3List();
            foreach (double length in lengths)
            {
                normedLengths.Add(new Line3(0, 0, 0, length, 0, 0));
            }
            return ComputeQuantity(normedLengths, out minCount, actArticleLength);
        }

        private static int ComputeQuantity(Line3List linePositions, out int minCount, double actualArticleLength)
        {
            int qua = 0;
            minCount = 0;
            List<double> lastLengths = new List<double>();
            
            foreach (Line3 pair in linePositions)
            {
                double estimation = pair.Length / actualArticleLength;

                int count = (int)Math.Floor(estimation);

                qua += count;

                // Rounding to four places keeps an exact multiple from leaving a tiny
                // floating-point leftover that would cost an extra piece.
                double lastElementLength = Util.Round(pair.Length - count * actualArticleLength, 4);

                if (lastElementLength > 0)
                {
                    lastLengths.Add(lastElementLength);
                }
                
                if (estimation > 1)
                {
                    estimation += 0.499;
                    minCount += Util.RoundToInt(estimation) - 1;
                }
            }

            lastLengths.Sort();
            lastLengths.Reverse();

            while (lastLengths.Count > 0)
            {
                double actLength = lastLengths[0];
                lastLengths.RemoveAt(0);

                // The last remaining leftover takes a piece of its own and ends the count.
                if (lastLengths.Count == 0)
                {
                    qua++;
                    return qua;
                }

                while (lastLengths.Count > 0 && actLength + lastLengths[lastLengths.Count - 1] <= actualArticleLength)
                {
                    actLength += lastLengths[lastLengths.Count - 1];
                    lastLengths.RemoveAt(lastLengths.Count - 1);
                }
                qua++;
            }
            return qua;
        }

        private static void CreateStandingPieceArticle(string name, int count, double price)
        {
            // Adds nothing for empty names or for names of six characters or fewer; otherwise it
            // looks up a fixed catalog article number.
            if (string.IsNullOrEmpty(name)) return;

            if (name.Length > 6)
            {
                name = name.Replace("_", "");
                name = "6536";
                PlantBaseArticle standing = CreateArticle(name);
                if (standing != null)
                {
                    AddToPartsList((PlantBaseArticle)standing.Clone(), count, price);
                }
            }
        }

        /// <summary>
        /// Passing ModuleArticle as searchClass searches Panels, and any other value searches the
        /// assembly system articles. A match is returned as its Clone, or null if there is none.
        /// </summary>
        private static PlantBaseArticle CreateArticle(string articleNumber, Type searchClass = null)
        {
            PlantBaseArticle article;
            if (searchClass == typeof(ModuleArticle))
            {
                article = PartsListHandler.Panels.Find(a => a.ArticleNumber == articleNumber);
            }
            else
            {
                article = PartsListHandler.AssemblySystemArticles.Find(a => a.ArticleNumber == articleNumber);
            }
            return article?.Clone() as PlantBaseArticle;
        }

        private static PlantBaseArticle CreateModuleArticle(string filename)
        {
            // Matches the file name of ArticleName regardless of case. Like CreateArticle, a
            // clone of the match is returned.
            return PartsListHandler.Panels.Find(a => Path.GetFileName(a.ArticleName.ToLower()) == filename.ToLower())?.Clone() as PlantBaseArticle;
        }

        private static void AddToPartsList(string articleNumber, int count, double price, bool countProfile = false)
        {
            // Unknown article numbers add nothing.
            PlantBaseArticle article = PartsListHandler.AssemblySystemArticles.Find(a => a.ArticleNumber == articleNumber);
            if (article != null)
            {
                AddToPartsList(article.Clone() as PlantBaseArticle, count, price, countProfile);
            }
        }

        /// <summary>
        /// A zero count returns before the price is set. AmountNet collects the raw count, and
        /// Amount adds the count divided by UnitAmount and rounded up, or the raw count when
        /// countProfile is set. Rounding happens per call, so two calls of 10 with UnitAmount 4
        /// give Amount 3 + 3 = 6. Each new item gets a Position equal to its one-based place in the
        /// list.
        /// </summary>
        private static void AddToPartsList(PlantBaseArticle article, int count, double price, bool countProfile = false)
        {
            if (count == 0) return;

            article.Price = price;
            bool newArticle = false;
            PartsListItem foundItem = _partsListItems.Find(a => a.ArticleNumber == article.ArticleNumber);
            if (foundItem == null)
            {
                foundItem = new PlantPartsListItem(article, Guid.Empty);
                newArticle = true;
            }

            foundItem.AmountNet += count;
            count = (int)Math.Ceiling(countProfile ? count : count / article.UnitAmount);

            foundItem.Amount = newArticle ? count : foundItem.Amount + count;

            if (newArticle)
            {
                _partsListItems.Add(foundItem);
                foundItem.Position = _partsListItems.Count;
            }
        }

        /// <summary>
        /// Pairs a profile length with an amount that can be changed and a customized flag fixed at
        /// construction.
        /// </summary>
        public class ProfileInfo
        {
            private readonly double _length;
            private int _amount;
            private readonly bool _customized;

            public ProfileInfo(int amount, double length, bool isCustomized)
            {
                _amount = amount;
                _length = length;
                _customized = isCustomized;
            }

            public double Length => _length;
            public int Amount { get { return _amount; } set { _amount = value; } }
            public bool IsCustomized { get { return _customized; } }
        }
    }
}
