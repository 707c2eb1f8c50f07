/*
 * Reports a story's quantities. GetQuantities runs the base calculation, then sets name to the
 * story name followed by its building name in parentheses. It reads height, area and volume from
 * the story and appends one display line for each. CreateElementInfo packs the same values, as
 * left by the last GetQuantities call, into a single five-entry row. Two lists of wall and support
 * quantities are created empty and exposed by reference.
 */
using System.Collections.Generic;
using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace Foundation
{
    internal class StoryQuantityNode : QuantityNode, IQuantityNode
    {
        // Fields
        private readonly List<WallQuantityElement> walls;
        /// <summary>
        /// Both lists are created once and returned by reference, so additions made through Walls
        /// and Supports land here.
        /// </summary>
        private readonly List<SupportQuantity> supports;

        // Methods
        public StoryQuantityNode() : base(typeof(BStory), typeof(BBuilding))
        {
            this.walls = new List<WallQuantityElement>();
            this.supports = new List<SupportQuantity>();
        }

        public override void GetQuantities(Torvolio.CyCore.IBaseObject element)
        {
            BStory story = element as BStory;
            if (story == null)
            {
                return;
            }
            // The base runs first, so the name, height, area and volume set below overwrite
            // whatever it may have assigned.
            base.GetQuantities(element);
            this.name = story.Props.ObjectName;
            // For example, story Level 1 in building Main gives Level 1 (Main), which serves both
            // as the identifier line and as the name in the row.
            this.name = this.name + " (" + story.Building.Props.ObjectName + ")";
            Torvolio.CyCore.Quantities.AreaResult result = story.GetAreaResult(new object[0]);
            this.height = story.Height;
            this.area = result.Area;
            this.volume = story.GetVolume(new object[0]);

            AppendElementInfo(ResourceHelper.GetString("strIdentifier"), this.name);

            AppendElementInfo(ResourceHelper.GetString("strStoryHeight"), 
                CreateUnitFromValue(this.height, UnitType.WORLD_UNIT_LENGTH, base.AddUnit));
            
            AppendElementInfo(ResourceHelper.GetString("strArea"), 
                CreateUnitFromValue(this.area, UnitType.WORLD_UNIT_AREA, base.AddUnit));

            AppendElementInfo(ResourceHelper.GetString("strVolume"), 
                CreateUnitFromValue(this.volume, UnitType.WORLD_UNIT_VOLUME, base.AddUnit));
        }

        /// <summary>
        /// Row order: type name, the combined story and building name, then height, area and volume
        /// with units.
        /// </summary>
        public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
        {
            AnyBaseInformation item = new AnyBaseInformation();
            item.FeatureList.Add(base.Type.Name);
            item.FeatureList.Add(this.name);
            item.FeatureList.Add(CreateUnitFromValue(this.height, UnitType.WORLD_UNIT_LENGTH, base.AddUnit));
            item.FeatureList.Add(CreateUnitFromValue(this.area, UnitType.WORLD_UNIT_AREA, base.AddUnit));
            item.FeatureList.Add(CreateUnitFromValue(this.volume, UnitType.WORLD_UNIT_VOLUME, base.AddUnit));
            
            detInfList.Add(item);
        }

        // Properties
        public List<WallQuantityElement> Walls
        {
            get
            {
                return this.walls;
            }
        }

        public List<SupportQuantity> Supports
        {
            get
            {
                return this.supports;
            }
        }
    }
}
