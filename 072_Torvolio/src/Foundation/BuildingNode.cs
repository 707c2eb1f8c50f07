/*
 * Represents a whole building in the quantity tree. It keeps the building's stories, gathers their
 * wall or support nodes on request, and records the building's name, height, area and volume.
 * GetQuantities must run before CreateElementInfo, because CreateElementInfo only formats the
 * height, area and volume fields that GetQuantities fills. Before that call those fields hold
 * whatever the base class left, which is zero by default for doubles.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore.Quantities;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;

namespace Foundation
{
  internal class BuildingNode : QuantityNode, IQuantityNode
  {
    /// <summary>
    /// Callers fill this list through Stories, and GetQuantityElementList reads each story's Walls
    /// or Supports from it, so an empty list gives empty results.
    /// </summary>
    private readonly List<StoryQuantityNode> stories;

    public BuildingNode() : base(typeof(BBuilding), typeof(BEnvironment))
    {
      name = Torvolio.CaltaRa.ResourceHelper.GetString("strBuildingSingular");
      stories = new List<StoryQuantityNode>();
    }

    public BuildingNode(Torvolio.CaltaRa.Model.BBuilding building) : base(typeof(BBuilding), typeof(BEnvironment))
    {
      name = Torvolio.CaltaRa.ResourceHelper.GetString("strBuildingSingular");
      stories = new List<StoryQuantityNode>();
      // The building's own object name overrides the generic resource name set just before.
      name = building.Props.ObjectName;
    }

    public List<QuantityNode> GetQuantityElementList(System.Type type)
    {
      var qNodes = new List<QuantityNode>();
      // Only exact type matches are recognised, walls or supports; any other type, including a
      // subclass, returns an empty list. Story order is kept, so the first story's nodes come
      // first.
      if (type == typeof(WallQuantityElement))
      {
        foreach (var st in stories)
          qNodes.AddRange(st.Walls);
      }
      else if (type == typeof(SupportQuantity))
      {
        foreach (var st in stories)
          qNodes.AddRange(st.Supports);
      }
      return qNodes;
    }

    public List<StoryQuantityNode> Stories { get { return stories; } }

    public string Name { get { return name; } }

    /// <summary>
    /// Input that is not a building is ignored and the fields keep their earlier values. Otherwise
    /// the base values are read first, then overwritten by the building's own height, area and
    /// volume, and four labelled rows are appended in a fixed order.
    /// </summary>
    public override void GetQuantities(Torvolio.CyCore.IBaseObject element)
    {
      var building = (element as BBuilding);
      if (building == null)
        return;

      base.GetQuantities(element);
      name = building.Props.ObjectName;

      var areaResult = building.GetAreaResult();
      height = building.GetHeight();
      area = areaResult.Area;
      volume = building.GetVolume();

      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strIdentifier"), name);
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strStoryHeight"), CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strArea"), CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      AppendElementInfo(Torvolio.PlugIns.QuantitySurvey.ResourceHelper.GetString("strVolume"), CreateUnitFromValue(volume, Torvolio.PrilaZo.UnitType.Volume, AddUnit));
    }

    /// <summary>
    /// Adds one entry of five features: type name, building name, then height, area and volume,
    /// formatted according to AddUnit.
    /// </summary>
    public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
    {
      var detailInfo = new AnyBaseInformation();
      detailInfo.FeatureList.Add(Type.Name);
      detailInfo.FeatureList.Add(name);
      detailInfo.FeatureList.Add(CreateUnitFromValue(height, Torvolio.PrilaZo.UnitType.Length, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(area, Torvolio.PrilaZo.UnitType.Area, AddUnit));
      detailInfo.FeatureList.Add(CreateUnitFromValue(volume, Torvolio.PrilaZo.UnitType.Volume, AddUnit));
      detInfList.Add(detailInfo);
    }

  }
}
