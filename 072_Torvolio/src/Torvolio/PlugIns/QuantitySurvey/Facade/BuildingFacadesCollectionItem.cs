/*
 * Plain data holders for facade results: a building name paired with its facade wall collections,
 * and per-wall name, length, width, height, area and full area values.
 */
using System.Collections.Generic;

namespace Torvolio.PlugIns.QuantitySurvey.Facade
{
    public class BuildingFacadesCollectionItem
    {
        /// <summary>
        /// The given list is stored by reference, so later changes by the caller show through this
        /// item.
        /// </summary>
        public BuildingFacadesCollectionItem(string buildingName, List<FacadeWallInfoCollection> facadeWallInfoCollection)
        {
            BuildingName = buildingName;
            FacadeWallInfoCollection = facadeWallInfoCollection;
        }

        public string BuildingName { get; set; }
        public List<FacadeWallInfoCollection> FacadeWallInfoCollection { get; set; }
    }

    public class FacadeWallInfo
    {
        public string Name { get; set; }

        public double Length { get; set; }

        public double Width { get; set; }

        public double Height { get; set; }

        public double Area { get; set; }

        public double FullArea { get; set; }
    }
}
