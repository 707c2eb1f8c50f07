using System.Collections.Generic;

namespace Torvolio.PlugIns.QuantitySurvey.Roof
{
    /// <summary>
    /// The class hold the itemCollection for the roof
    /// </summary>
    public class RoofInformationItemCollection
    {
        /// <summary>
        /// ctor
        /// </summary>
        /// <param name="chosenBuilding">building name</param>
        public RoofInformationItemCollection(string chosenBuilding)
        {
            // Stored as given. Null or empty is not checked.
            BuildingName = chosenBuilding;

            // The list starts empty and is never null after construction, so callers can add items
            // straight away.
            RoofInformationItems = new List<RoofInformationItem>();
        }

        /// <summary>
        /// building name
        /// </summary>
        public string BuildingName { get; set; }

        /// <summary>
        /// roof informations.
        /// </summary>
        public List<RoofInformationItem> RoofInformationItems { get; set; }
    }
}
